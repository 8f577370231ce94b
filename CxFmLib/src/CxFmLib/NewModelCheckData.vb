' Builds, for one floor and one component type, a flat list of check rows that pairs annotation
' texts read from the drawing's layers with the block instances placed in the matching
' standard-drawing group, so that matches, leftovers and error types can be shown as a tree.
' GetBoundData and IsNoUsedName pass the component name to a per-type collector. Collectors that
' gather both texts and blocks group and pair them in GetColumnCheckNodes or GetBeamCheckNodes.
' Collectors that reach that point finish through Classification and GetChildNode, which add the
' remaining-text rows and the error-type rows. Rows link through ID and ParentID: fixed negative
' IDs mark header rows, and GetMaxId hands out positive IDs from one shared counter. The steps
' share the isAll flag, which GetBoundData sets, and the SameTextEntityCalss instance, which each
' text collector recreates.
Imports System.Text.RegularExpressions
Imports Raldaza.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxGraphic.GraphicFilter
Imports BelneVia
Imports BelneVia.Sort
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.XDbInstance
Imports DorroVio
Imports DorroVio.BeamInfo
Imports DorroVio.ComponentStrUtil
Imports MxDrawXLib

Namespace CxFmLib
    ''' <summary>
    ''' Create one instance per floor, then call GetBoundData or IsNoUsedName. Every private
    ''' collector reads FloorNum and the shared fields set here.
    ''' </summary>
    Public Class NewModelCheckData
        ''' <summary>
        ''' Passed to GetIDGroups and appended to every standard-drawing group name. For example,
        ''' floor 3 and type Column give the name "共用XX系列标准图集3Column".
        ''' </summary>
        Public FloorNum As Integer
        ''' <summary>
        ''' Each text collector replaces this with a new instance before reading texts, so whatever
        ''' AddText remembers lasts only one collection pass.
        ''' </summary>
        Protected Property mSameTextEntityCalss As SameTextEntityCalss
        ''' <summary>
        ''' Taken from m_DbM.LayerManage in the constructor. It supplies the ID groups whose ToStr
        ''' values are used as layer selections.
        ''' </summary>
        Private mIDGroupManage As LayerManager
        ''' <summary>
        ''' When False, GetChildNode drops data rows that end up with no child row. GetBoundData
        ''' sets it. IsNoUsedName keeps the value left by the last GetBoundData call, which is True
        ''' on a fresh instance.
        ''' </summary>
        Private isAll As Boolean = True
        ''' <summary>
        ''' Shared by all instances and never reset, so the IDs from GetMaxId keep rising across
        ''' floors and calls. Because they start above 100, they stay apart from the negative header
        ''' IDs.
        ''' </summary>
        Private Shared mMaxId As Integer = 100

        ''' <summary>
        ''' Work item for the natural-order grouping at the end of the class. strName is consumed
        ''' one token at a time, and temStr holds the token just removed.
        ''' </summary>
        Private Class CheckNodeData
            Public pCheckNode As CheckNode
            Public strName As String
            Public temStr As String
        End Class

        ''' <summary>
        ''' Orders groups by the token of each group's first item. Numeric tokens come first, by
        ''' value. Tokens containing a letter come next, compared in lower case. Other tokens come
        ''' last.
        ''' </summary>
        Private Class SortGroup
            Implements IComparer(Of List(Of CheckNodeData))

            Public Function Compare(x As List(Of CheckNodeData), y As List(Of CheckNodeData)) As Integer _
                Implements IComparer(Of List(Of CheckNodeData)).Compare
                ' ClassGroup creates each group with one item, so x(0) and y(0) always exist when
                ' the groups come from there.
                If x Is Nothing OrElse y Is Nothing Then
                    Return 0
                ElseIf IsNumeric(x(0).temStr) Then
                    If IsNumeric(y(0).temStr) Then
                        ' Example: tokens "12" and "3" compare as 12 > 3, so this returns 1 and
                        ' the "3" group sorts first. Equal values fall through to -1.
                        Dim xNum As Integer = CInt(x(0).temStr)
                        Dim yNum As Integer = CInt(y(0).temStr)
                        If xNum > yNum Then
                            Return 1
                        End If
                        Return -1
                    Else
                        Return -1
                    End If
                Else
                    ' A non-numeric token always sorts after a numeric one.
                    If IsNumeric(y(0).temStr) Then
                        Return 1
                    Else
                        If Regex.IsMatch(x(0).temStr, "[a-zA-Z]") Then
                            If Regex.IsMatch(y(0).temStr, "[a-zA-Z]") Then
                                ' LCase makes "b" and "B" compare as the same text. Example: "a"
                                ' against "K" compares "a" with "k" and returns -1.
                                If LCase(x(0).temStr) > LCase(y(0).temStr) Then
                                    Return 1
                                Else
                                    Return -1
                                End If
                            Else
                                ' A token with a letter comes before one without letters, such as
                                ' a punctuation character. Two letterless tokens compare as 0.
                                Return -1
                            End If
                        Else
                            If Regex.IsMatch(y(0).temStr, "[a-zA-Z]") Then
                                Return 1
                            Else
                                Return 0
                            End If
                        End If
                    End If
                End If
            End Function

        End Class


        ''' <summary>
        ''' One drawing item in a check. Name is the pairing key, FullName is the grouping and
        ''' display text, and pEnt is the entity. SpanStr is set only for beam annotation texts.
        ''' </summary>
        Public Class Data
            Public Name As String
            Public FullName As String
            Public pEnt As MxDrawEntity
            Public SpanStr As String

            ''' <summary>
            ''' Used for annotation texts, where the name and the full name are the same string.
            ''' </summary>
            Public Sub New(name As String, pEnt As MxDrawEntity)
                Me.Name = name
                Me.FullName = name
                Me.pEnt = pEnt
            End Sub

            ''' <summary>
            ''' Used for blocks, where Name and FullName come from the resolved symbol and can
            ''' differ.
            ''' </summary>
            Public Sub New(name As String, fullname As String, pEnt As MxDrawEntity)
                Me.Name = name
                Me.FullName = fullname
                Me.pEnt = pEnt
            End Sub

        End Class

        ''' <summary>
        ''' A row of the check tree. Data rows carry the paired lists, error and remaining rows
        ''' carry ErrData, and header rows carry only FullName. ID and ParentID link rows into a
        ''' tree.
        ''' </summary>
        Public Class CheckNode
            Public ListCptData As List(Of NewModelCheckData.Data)
            Public ListBaseData As List(Of NewModelCheckData.Data)
            Public ErrData As List(Of NewModelCheckData.Data)
            Public Property ID As Long
            Public Property ParentID As Long
            Public Property Name As String
            Public Property FullName As String
            ''' <summary>
            ''' Zero for data and header rows. Error rows take the level that CptErrorTypeUtil gives
            ''' for their text.
            ''' </summary>
            Public sign As Integer

            ''' <summary>
            ''' Name and FullName come from the first entry of cptDatas, or from the first entry of
            ''' baseDatas when cptDatas is empty. cptDatas must not be Nothing. baseDatas may be
            ''' Nothing only when cptDatas has items.
            ''' </summary>
            Public Sub New(cptDatas As List(Of NewModelCheckData.Data), baseDatas As List(Of NewModelCheckData.Data), Id As Long,
                           ParentId As Long)
                ListCptData = cptDatas
                ListBaseData = baseDatas
                Me.ID = Id
                Me.ParentID = ParentId
                Name = GetName()
                FullName = GetFullName()
                sign = 0
            End Sub

            ''' <summary>
            ''' Builds an error or remaining row. ListCptData and ListBaseData stay Nothing, so
            ''' these rows are never passed back into GetChildNode.
            ''' </summary>
            Public Sub New(ErrStr As String, ErrData As List(Of NewModelCheckData.Data), Id As Long, ParentId As Long)
                Me.FullName = ErrStr
                Me.ErrData = ErrData
                Me.ID = Id
                Me.ParentID = ParentId
                Me.sign = CptErrorTypeUtil.GetErrorLevelByTypeName(ErrStr)
            End Sub

            ''' <summary>
            ''' Header rows such as the ones GetBoundData adds. No data lists are set.
            ''' </summary>
            Public Sub New(fullName As String, id As Long, parentId As Long)
                Me.FullName = fullName
                Me.ID = id
                Me.ParentID = parentId
                Me.sign = 0
            End Sub

            Private Function GetName() As String
                If ListCptData.Count <> 0 Then
                    Return ListCptData.Item(0).Name
                Else
                    If ListBaseData.Count <> 0 Then
                        Return ListBaseData.Item(0).Name
                    Else
                        Return Nothing
                    End If
                End If
            End Function

            Private Function GetFullName() As String
                If ListCptData.Count <> 0 Then
                    Return ListCptData.Item(0).FullName
                Else
                    If ListBaseData.Count <> 0 Then
                        Return ListBaseData.Item(0).FullName
                    Else
                        Return Nothing
                    End If
                End If
            End Function

            ''' <summary>
            ''' Looks up the symbol of the first entity in ListCptData by its ObjectID. Returns
            ''' Nothing when the list is empty or no symbol is found.
            ''' </summary>
            Public Function GetXSymbleFullName() As String
                If ListCptData.Count <> 0 Then
                    Dim xsymble = m_DbM.MxDraw.GetXSymbleByInsId(ListCptData.Item(0).pEnt.ObjectID)
                    If (xsymble Is Nothing) Then
                        Return Nothing
                    Else
                        Return xsymble.FullName
                    End If
                Else
                    Return Nothing
                End If
            End Function

        End Class


        Public Sub New(floorNum As Integer)
            Me.FloorNum = floorNum
            ' The layer manager is captured once here. Later calls keep using it even if
            ' m_DbM.LayerManage changes.
            Me.mIDGroupManage = m_DbM.LayerManage
        End Sub

        ''' <summary>
        ''' Increments before returning, so the first ID handed out is 101 and each call gives a new
        ''' value.
        ''' </summary>
        Private Function GetMaxId() As Integer
            mMaxId = mMaxId + 1
            Return mMaxId
        End Function

        ''' <summary>
        ''' Appends header rows, then the collector's rows for currComponent, to listObj. An
        ''' unrecognised name adds nothing. MakeCurrentOcx is called before any entity is read.
        ''' isAll is stored before collecting because GetChildNode reads it.
        ''' </summary>
        Public Sub GetBoundData(currComponent As String, ByRef listObj As List(Of CheckNode), pIsAll As Boolean)
            m_DbM.CptCadObj.MakeCurrentOcx()
            Me.isAll = pIsAll
            If currComponent = "IndependentFoundation" Then
                ' Header row with ID -1 under parent -2. Collectors receive parentId -1, so their
                ' data rows hang under this header.
                listObj.Add(New CheckNode("构件", -1, -2))
                Dim listBaseObj = GetIndependentFoundationDimetion("IndependentFoundation", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If
            ElseIf currComponent = "BearOGeotechnicalBeam" Then
                listObj.Add(New CheckNode("BearOGeotechnicalBeam", -1, -2))
                Dim listBaseObj = GetBeamDimetion("BearOGeotechnicalBeam", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If
            ElseIf currComponent = "Column" Then
                listObj.Add(New CheckNode("Column", -1, -2))
                Dim listBaseObj = GetColumnDimetion("Column", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If
            ElseIf currComponent = "FrameBeam" Then
                listObj.Add(New CheckNode("FrameBeam", -1, -2))
                Dim listBaseObj = GetBeamDimetion("FrameBeam", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If

            ElseIf currComponent = "ProtecWall" Then
                listObj.Add(New CheckNode("ProtecWall", -1, -2))
                Dim listWall = GetWallCheckNode("ProtecWall", -1)
                If listWall IsNot Nothing Then
                    If listWall.Count > 0 Then
                        listObj.AddRange(listWall)
                    End If
                End If
            ElseIf currComponent = "BearWall" Then
                listObj.Add(New CheckNode("BearWall", -1, -2))
                Dim listWall = GetWallCheckNode("BearWall", -1)
                If listWall IsNot Nothing Then
                    If listWall.Count > 0 Then
                        listObj.AddRange(listWall)
                    End If
                End If
            ElseIf currComponent = "TransfloorSlab" Then
                '添加上筑,底筑,相关板   
                listObj.Add(New CheckNode("TransfloorSlab", -4, -5))
                ' With the -4 row added just above as the top, rows -3, -2 and -1 sit under it.
                ' GetBoardCheckNode files upper slabs under -3, the 筑台 types under -2 and
                ' TransfloorSlabCor under -1.
                listObj.Add(New CheckNode("TransfloorSlab", -3, -4))
                listObj.Add(New CheckNode("TransfloorSlabbBase", -2, -4))
                listObj.Add(New CheckNode("TransfloorSlabCor", -1, -4))
                Dim SlabListNode = GetBoardCheckNode("TransfloorSlab")
                If SlabListNode IsNot Nothing Then
                    If SlabListNode.Count > 0 Then
                        listObj.AddRange(SlabListNode)
                    End If
                End If
            ElseIf currComponent = "DoorWindowHole" Then
                ' Door, window and hole rows use the same 构件 header text as independent
                ' foundations.
                listObj.Add(New CheckNode("构件", -1, -2))
                Dim listBaseObj = GetDoorWindowHoleDimetion("DoorWindowHole", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If
            ElseIf currComponent = "RaftFoundationBoard" Then
                listObj.Add(New CheckNode("RaftFoundationBoard", -1, -2))
                Dim listBaseObj = GetRaftFoundationBoardCheckNode("RaftFoundationBoard", -1)
                If listBaseObj IsNot Nothing Then
                    If listBaseObj.Count > 0 Then
                        listObj.AddRange(listBaseObj)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' 判断图纸中是否还有未使用的标注
        ''' </summary>
        Public Function IsNoUsedName(currComponent As String) As Boolean
            ' Runs the same collectors without header rows and reports whether any row is a
            ' remaining-text row. An unrecognised name leaves the list empty, which gives False.
            Dim listObj As New List(Of CheckNode)
            If currComponent = "IndependentFoundation" Then
                listObj = GetIndependentFoundationDimetion("IndependentFoundation", -1)
            ElseIf currComponent = "BearOGeotechnicalBeam" Then
                listObj = GetBeamDimetion("BearOGeotechnicalBeam", -1)
            ElseIf currComponent = "Column" Then
                listObj = GetColumnDimetion("Column", -1)
            ElseIf currComponent = "FrameBeam" Then
                listObj = GetBeamDimetion("FrameBeam", -1)
            ElseIf currComponent = "ProtecWall" Then
                listObj = GetWallCheckNode("ProtecWall", -1)
            ElseIf currComponent = "BearWall" Then
                listObj = GetWallCheckNode("BearWall", -1)
            ElseIf currComponent = "TransfloorSlab" Then
                listObj = GetBoardCheckNode("TransfloorSlab")
            ElseIf currComponent = "DoorWindowHole" Then
                listObj = GetDoorWindowHoleDimetion("DoorWindowHole", -1)
            ElseIf currComponent = "RaftFoundationBoard" Then
                listObj = GetRaftFoundationBoardCheckNode("RaftFoundationBoard", -1)
            End If
            Return TraverseCheckNode(listObj)
        End Function

        Private Function TraverseCheckNode(pList As List(Of CheckNode)) As Boolean
            ' The door, window and hole collector can return Nothing, and that value arrives here.
            If (pList Is Nothing) Then
                Return False
            End If

            For Each lCheckNode In pList
                ' Returns True at the first node whose FullName contains "剩余:". A Nothing list
                ' gives False.
                If lCheckNode.FullName.Contains("剩余:") Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' True means the text is skipped. That happens for a comma with a # or comma on each side,
        ''' such as "#,#" or ",,,", or for a text that starts with a digit, such as "2KL1". Callers
        ''' reach this only after the type filter accepted the text. First needs at least one
        ''' character.
        ''' </summary>
        Private Function FiltText(pStr As String) As Boolean
            If Regex.IsMatch(pStr, "[#,],[#,]") Then
                Return True
            End If
            If IsNumeric(pStr.First) Then
                Return True
            End If
            Return False
        End Function

#Region "独立基础"

        ''' <summary>
        ''' Collects annotation texts from every layer in the floor's ID groups and keeps those the
        ''' foundation filter accepts. It then resolves each block instance of the standard-drawing
        ''' group to its symbol and pairs the two sides by name.
        ''' </summary>
        Private Function GetIndependentFoundationDimetion(type As String, parentId As Integer) As List(Of CheckNode)
            mSameTextEntityCalss = New SameTextEntityCalss
            ' Nothing from GetIDGroups ends the collection with an empty list.
            Dim listDr = mIDGroupManage.GetIDGroups(FloorNum, type)
            If listDr Is Nothing Then
                Return New List(Of CheckNode)
            End If

            Dim pFilter = FilterClassUtil.GetIFTypeFilter(False)
            Dim entLst As List(Of MxDrawEntity) = New List(Of MxDrawEntity)

            For Each itm In listDr
                ' Each ID group's ToStr value is used as a layer selection, and only TEXT entities
                ' are requested.
                Dim listText = GetAllEntity1(itm.ToStr, "TEXT")
                If listText IsNot Nothing Then
                    entLst.AddRange(listText)
                End If
            Next

            If entLst Is Nothing Then
                Return New List(Of CheckNode)
            End If

            Dim listCptData As New List(Of Data)
            For Each itm As MxDrawText In entLst
                Dim tempText = itm.TextString.Trim
                Dim matchText As String = Nothing
                ' Texts the foundation filter does not accept are skipped. The filter is given the
                ' trimmed text.
                If Not pFilter.Contains(tempText, matchText) Then
                    Continue For
                End If

                ' A text is dropped when AddText returns False. The instance was recreated at the
                ' top of this method, so only texts from this pass count.
                If Not mSameTextEntityCalss.AddText(itm) Then
                    Continue For
                End If

                If FiltText(tempText) Then
                    Continue For
                End If

                ' The untrimmed text becomes both Name and FullName. Pairing later compares it
                ' exactly with the symbol Name, so a trailing space prevents a match.
                Dim data = New Data(itm.TextString, itm)
                listCptData.Add(data)
            Next

            Dim typeName = "共用XX系列标准图集" & FloorNum & type

            Dim ents = GetAllEntity1(typeName)

            Dim listBaseData As New List(Of Data)
            ' With no block instance at all, the texts are dropped too and an empty list is
            ' returned.
            If ents Is Nothing OrElse ents.Count = 0 Then
                Return New List(Of CheckNode)
            Else
                '用于根据空文字查找到所对应构件
                For Each itm In ents
                    ' Each instance is resolved to its symbol through its block name. Instances
                    ' without a symbol are skipped.
                    Dim BlockName = XComponentParam.GetBlockName(m_DbM.CptCadObj, itm.ObjectID)
                    Dim Symble = m_DbM.MxDraw.HandleToXSymble(BlockName)
                    If Symble Is Nothing Then
                        Continue For
                    End If

                    Dim basedata = New Data(Symble.Name, Symble.FullName, itm)
                    listBaseData.Add(basedata)
                Next
            End If

            ' The block list is passed first, so inside GetColumnCheckNodes the parameter named
            ' listCptData holds blocks and the second list holds these texts.
            Return GetColumnCheckNodes(listBaseData, listCptData, parentId)
        End Function

#End Region

#Region "梁"

        '获取梁维数
        Private Function GetBeamDimetion(type As String, parentId As Integer) As List(Of CheckNode)
            mSameTextEntityCalss = New SameTextEntityCalss
            Dim listDr = mIDGroupManage.GetIDGroups(FloorNum, type)
            If listDr Is Nothing Then
                Return New List(Of CheckNode)
            End If
            Dim pFilter = FilterClassUtil.GetBeamTypeFilter(False)
            Dim entLst As List(Of MxDrawEntity) = New List(Of MxDrawEntity)

            For Each itm In listDr
                Dim listText = GetAllEntity1(itm.ToStr, "TEXT")
                If listText IsNot Nothing Then
                    entLst.AddRange(listText)
                End If
            Next

            If entLst Is Nothing Then
                Return New List(Of CheckNode)
            End If

            Dim listCptData As New List(Of Data)
            For Each itm As MxDrawText In entLst
                Dim tempText = itm.TextString.Trim
                Dim matchText As String = Nothing
                ' Unlike the other collectors, this one gives the filter the untrimmed text. The
                ' matched part becomes the beam type.
                If Not pFilter.Contains(itm.TextString, matchText) Then
                    Continue For
                End If

                If Not mSameTextEntityCalss.AddText(itm) Then
                    Continue For
                End If

                If FiltText(tempText) Then
                    Continue For
                End If


                Dim dimBase = New BeamInfo.BeamDim

                dimBase.EntityName = itm
                dimBase.BeamType = matchText

                ' Texts whose span and size cannot be read are skipped. On success, dimBase
                ' supplies Name, SpanStr and IsHasSize.
                If Not RecoSpanAndSize(itm.TextString, dimBase) Then
                    Continue For
                End If
                Dim data = New Data(dimBase.Name, itm)
                data.SpanStr = dimBase.SpanStr
                ' Labels with a size go to the front. Within a key group, a sized label therefore
                ' comes first and names any text-only row built from that group.
                If dimBase.IsHasSize Then
                    listCptData.Insert(0, data)
                Else
                    listCptData.Add(data)
                End If

            Next

            Dim baseType = "共用XX系列标准图集" & FloorNum & type

            Dim ents = GetAllEntity1(baseType)

            Dim listBaseData As New List(Of Data)
            If ents Is Nothing OrElse ents.Count = 0 Then
                Return New List(Of CheckNode)
            Else
                '用于根据空文字查找到所对应构件
                For Each itm In ents
                    Dim BlockName = XComponentParam.GetBlockName(m_DbM.CptCadObj, itm.ObjectID)
                    Dim Symble = m_DbM.MxDraw.HandleToXSymble(BlockName)
                    If Symble Is Nothing Then
                        Continue For
                    End If
                    Dim basedata = New Data(Symble.Name, Symble.FullName, itm)
                    listBaseData.Add(basedata)
                Next
            End If
            ' The block list is again passed first, into the parameter named ListCptData.
            Return GetBeamCheckNodes(listBaseData, listCptData, parentId)
        End Function

        ''' <summary>
        ''' Pairs block groups with annotation groups. Blocks are grouped by FullName, and texts by
        ''' Name(SpanStr). Each block group is looked up by its FullName up to the first ")":
        ''' "KL1(2A)300x600" gives "KL1(2A)", and a FullName with no ")" has one appended.
        ''' Collection keys compare without regard to case.
        ''' </summary>
        Private Function GetBeamCheckNodes(ListCptData As List(Of Data), ListBaseData As List(Of Data),
                                           parentId As Integer) As List(Of CheckNode)
            Dim CptDataCol As New Collection
            Dim BaseDataCol As New Collection
            For Each cptItem In ListCptData
                If CptDataCol.Contains(cptItem.FullName) Then
                    Dim list = CType(CptDataCol(cptItem.FullName), List(Of Data))
                    list.Add(cptItem)
                Else
                    Dim list As New List(Of Data)
                    list.Add(cptItem)
                    CptDataCol.Add(list, cptItem.FullName)
                End If
            Next

            For Each baseItem In ListBaseData
                ' Texts with the same name and span share one group. For example, Name "KL1" with
                ' SpanStr "2A" goes under the key "KL1(2A)".
                Dim FullName As String = baseItem.Name & "(" & baseItem.SpanStr & ")"
                If BaseDataCol.Contains(FullName) Then
                    Dim list = CType(BaseDataCol(FullName), List(Of Data))
                    list.Add(baseItem)
                Else
                    Dim list As New List(Of Data)
                    list.Add(baseItem)
                    BaseDataCol.Add(list, FullName)
                End If
            Next

            Dim CheckNodes As New List(Of CheckNode)
            Dim i As Integer = 1
            '用于检测基础数据中那些没有使用过的
            Dim listFulls As New List(Of String)
            ' i stays 1. Each pass takes the first remaining block group and removes it, so the
            ' loop ends once the collection is empty.
            Do Until i > CptDataCol.Count
                Dim cptData = CType(CptDataCol(i), List(Of Data))
                Dim FullName1 As String = cptData(0).FullName

                Dim strNames As String() = FullName1.Split(")"c)

                FullName1 = strNames(0) & ")"
                If BaseDataCol.Contains(FullName1) Then
                    Dim baseData = CType(BaseDataCol(FullName1), List(Of Data))
                    ' Each row gets its own ID from GetMaxId. A block group with no matching texts
                    ' still gets a row, with an empty text list.
                    CheckNodes.Add(New CheckNode(cptData, baseData, GetMaxId, parentId))
                Else
                    Dim baseData As New List(Of Data)
                    CheckNodes.Add(New CheckNode(cptData, baseData, GetMaxId, parentId))
                End If
                ' The keys recorded here let the next loop find the text groups that no block
                ' group claimed.
                listFulls.Add(FullName1)
                CptDataCol.Remove(i)
            Loop

            '基础数据中更改过标注导致的没有监测出来不符合错误
            For Each listBase As List(Of Data) In BaseDataCol
                Dim name = listBase(0).Name & "(" & listBase(0).SpanStr & ")"
                ' Rebuilds the same Name(SpanStr) key the text group was stored under, so the
                ' comparison with listFulls is like for like.
                If listFulls.Contains(name) Then

                Else
                    Dim cptData As New List(Of Data)
                    CheckNodes.Add(New CheckNode(cptData, listBase, GetMaxId, parentId))
                End If
            Next

            ' The rows are sorted first, then GetChildNode adds their child rows.
            Dim listTSNode = Classification(CheckNodes)

            Return GetChildNode(listTSNode)
        End Function

#End Region

#Region "柱"

        '获取柱维数
        Private Function GetColumnDimetion(type As String, parentId As Integer) As List(Of CheckNode)
            mSameTextEntityCalss = New SameTextEntityCalss
            Dim listDr = mIDGroupManage.GetIDGroups(FloorNum, type)
            If listDr Is Nothing Then
                Return New List(Of CheckNode)
            End If
            Dim pFilter = FilterClassUtil.GetColumnTypeFilter(False)
            Dim select1 As String = Nothing
            For Each itm In listDr
                ' Layer names are joined with commas so that one GetAllEntity1 call covers every
                ' group; layers "A" and "B" give "A,B". Blank names are skipped.
                Dim layerName = itm.ToStr
                If layerName = "" Then
                    Continue For
                End If
                If select1 Is Nothing Then
                    select1 = layerName
                Else
                    select1 = select1 & "," & layerName
                End If
            Next
            Dim entLst = GetAllEntity1(select1, "TEXT")
            If entLst Is Nothing Then
                Return New List(Of CheckNode)
            End If
            '分类其他构件字
            Dim listCptData As New List(Of NewModelCheckData.Data)
            For Each itm As MxDrawText In entLst
                ' Texts whose Floor tag value is GeogRoad are left out before any filtering.
                If (GraphicFilterTagged.GetTaggedValue(itm, "Floor") = ETaggedType.GeogRoad) Then
                    Continue For
                End If

                Dim tempText = itm.TextString.Trim
                Dim matchText As String = Nothing
                If Not pFilter.Contains(tempText, matchText) Then
                    Continue For
                End If
                Dim tempHandle As String = ""
                ' When AddText rejects a text, the new text is kept only if it carries the
                ' CcRemove tag with GeogRoadHead. In that case the earlier Data whose entity
                ' handle equals tempHandle is removed, and the new text is added below in its
                ' place.
                If Not mSameTextEntityCalss.AddText(itm, tempHandle) Then
                    If Not GraphicFilterTagged.IsTagged(itm, "CcRemove", ETaggedType.GeogRoadHead) Then
                        Continue For
                    End If

                    ' Removing an item during For Each is acceptable here only because Exit For
                    ' follows at once, before the enumerator moves on.
                    For Each tempData In listCptData
                        If tempData.pEnt.handle = tempHandle Then
                            listCptData.Remove(tempData)
                            Exit For
                        End If
                    Next
                End If

                If FiltText(tempText) Then
                    Continue For
                End If

                Dim data = New Data(itm.TextString, itm)
                listCptData.Add(data)

            Next

            Dim typeName = "共用XX系列标准图集" & FloorNum & type

            Dim ents = GetAllEntity1(typeName)

            Dim listBaseData As New List(Of Data)
            If ents Is Nothing OrElse ents.Count = 0 Then
                Return New List(Of CheckNode)
            Else
                '用于根据空文字查找到所对应构件
                For Each itm In ents
                    Dim BlockName = XComponentParam.GetBlockName(m_DbM.CptCadObj, itm.ObjectID)
                    Dim Symble As XDbSymble.XSymble = m_DbM.MxDraw.HandleToXSymble(BlockName)
                    ' CType passes Nothing through when the symbol lookup failed, and such
                    ' instances are skipped.
                    Dim colSymble As XDbSymble.XSymbleColunm = CType(Symble, XDbSymble.XSymbleColunm)
                    If colSymble Is Nothing Then
                        Continue For
                    End If
                    Dim basedata = New Data(colSymble.Name, colSymble.FullName, itm)
                    listBaseData.Add(basedata)
                Next
            End If

            Return GetColumnCheckNodes(listBaseData, listCptData, parentId)
        End Function

        ''' <summary>
        ''' Pairing like GetBeamCheckNodes. Block groups are keyed by FullName, but each is matched
        ''' by its first item's Name against text groups keyed by the whole text. Two block groups
        ''' that share a Name but differ in FullName therefore both pair with the same text group.
        ''' </summary>
        Private Function GetColumnCheckNodes(listCptData As List(Of Data), ListBaseData As List(Of Data),
                                             parentId As Integer) As List(Of CheckNode)
            Dim CptDataCol As New Collection
            Dim BaseDataCol As New Collection
            For Each cptItem In listCptData
                If CptDataCol.Contains(cptItem.FullName) Then
                    Dim list = CType(CptDataCol(cptItem.FullName), List(Of Data))
                    list.Add(cptItem)
                Else
                    Dim list As New List(Of Data)
                    list.Add(cptItem)
                    CptDataCol.Add(list, cptItem.FullName)
                End If
            Next

            For Each baseItem In ListBaseData
                Dim FullName As String = baseItem.FullName
                If BaseDataCol.Contains(FullName) Then
                    Dim list = CType(BaseDataCol(FullName), List(Of Data))
                    list.Add(baseItem)
                Else
                    Dim list As New List(Of Data)
                    list.Add(baseItem)
                    BaseDataCol.Add(list, FullName)
                End If
            Next

            Dim CheckNodes As New List(Of CheckNode)
            Dim i As Integer = 1
            '用于检测基础数据中那些没有使用过的
            Dim listFulls As New List(Of String)
            ' Drains the collection from the front in the same way as GetBeamCheckNodes.
            Do Until i > CptDataCol.Count
                Dim cptData = CType(CptDataCol(i), List(Of Data))
                Dim FullName1 As String = cptData(0).Name

                If BaseDataCol.Contains(FullName1) Then
                    Dim baseData = CType(BaseDataCol(FullName1), List(Of Data))
                    CheckNodes.Add(New CheckNode(cptData, baseData, GetMaxId, parentId))
                Else
                    Dim baseData As New List(Of Data)
                    CheckNodes.Add(New CheckNode(cptData, baseData, GetMaxId, parentId))
                End If
                listFulls.Add(FullName1)
                CptDataCol.Remove(i)
            Loop

            '基础数据中更改过标注导致的没有监测出来不符合错误
            For Each listBase As List(Of Data) In BaseDataCol
                ' The leftover check uses the text group's FullName, the same key the group was
                ' stored under.
                If listFulls.Contains(listBase(0).FullName) Then

                Else
                    Dim cptData As New List(Of Data)
                    CheckNodes.Add(New CheckNode(cptData, listBase, GetMaxId, parentId))
                End If
            Next

            Dim listTSNode = Classification(CheckNodes)

            Return GetChildNode(listTSNode)
        End Function

#End Region

#Region "（独基，)墙"

        ''' <summary>
        ''' Walls have no annotation side. Blocks are grouped by symbol FullName, which is used as
        ''' both Name and FullName. Each group becomes a row whose ListBaseData is Nothing, so
        ''' GetChildNode can give it error rows but no remaining-text row.
        ''' </summary>
        Private Function GetWallCheckNode(type As String, parentId As Integer) As List(Of CheckNode)
            Dim typeName = "共用XX系列标准图集" & FloorNum & type

            Dim ents = GetAllEntity1(typeName)

            If ents Is Nothing OrElse ents.Count = 0 Then
                Return New List(Of CheckNode)
            End If
            Dim BaseDataCol As New Collection
            Dim listNodes As New List(Of CheckNode)
            For Each pEnt In ents
                Dim BlockName = XComponentParam.GetBlockName(m_DbM.CptCadObj, pEnt.ObjectID)
                Dim Symble = m_DbM.MxDraw.HandleToXSymble(BlockName)
                If Symble Is Nothing Then
                    Continue For
                End If
                Dim basedata = New Data(Symble.FullName, Symble.FullName, pEnt)

                If BaseDataCol.Contains(basedata.Name) Then
                    Dim list = CType(BaseDataCol(basedata.Name), List(Of Data))
                    list.Add(basedata)
                Else
                    Dim listBaseData As New List(Of Data)
                    listBaseData.Add(basedata)
                    BaseDataCol.Add(listBaseData, basedata.Name)
                End If
            Next

            For Each list As List(Of Data) In BaseDataCol
                listNodes.Add(New CheckNode(list, Nothing, GetMaxId, parentId))
            Next

            Dim listTSNode = Classification(listNodes)

            Return GetChildNode(listTSNode)
        End Function

#End Region

#Region "板"

        ''' <summary>
        ''' Reads the instances of five standard-drawing groups in one call and sorts them into
        ''' three lists by ComponentType. Each list is grouped by FullName, and its rows get parent
        ''' -3, -2 or -1, which are the header IDs GetBoundData creates for TransfloorSlab.
        ''' </summary>
        Private Function GetBoardCheckNode(type As String) As List(Of CheckNode)
            Dim listCheckNode As New List(Of CheckNode)
            Dim Type1 = "共用XX系列标准图集" & FloorNum & "TransfloorSlab"
            Dim Type2 = "共用XX系列标准图集" & FloorNum & "筑台"
            Dim Type3 = "共用XX系列标准图集" & FloorNum & "下筑台"
            Dim Type4 = "共用XX系列标准图集" & FloorNum & "筑台部分柱"
            Dim Type5 = "共用XX系列标准图集" & FloorNum & "TransfloorSlabCor"

            Dim select1 As String = Type1 & "," & Type2 & "," & Type3 & "," & Type4 & "," & Type5

            Dim ents = GetAllEntity1(
                select1)

            ' With no instances, no rows are built and only the empty list goes on to sorting.
            If ents.Count <> 0 Then
                Dim SoftUpBoards As New List(Of XInstanceBoard)
                Dim SoftCurrBoards As New List(Of XInstanceBoardSlj)
                Dim SoftDownBoards As New List(Of XInstanceBoardFj)
                For Each itm In ents
                    Dim eInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, itm)
                    ' Each CType expects CreateAttrBase to return the instance class that matches
                    ' its ComponentType. Component types outside the five listed are ignored.
                    If eInstance.ComponentType = "TransfloorSlab" Then
                        SoftUpBoards.Add(CType(eInstance, XDbInstance.XInstanceBoard))
                    ElseIf eInstance.ComponentType = "筑台" OrElse
                           eInstance.ComponentType = "下筑台" OrElse
                           eInstance.ComponentType = "筑台部分柱" Then
                        SoftCurrBoards.Add(CType(eInstance, XDbInstance.XInstanceBoardSlj))
                    ElseIf eInstance.ComponentType = "TransfloorSlabCor" Then
                        SoftDownBoards.Add(CType(eInstance, XDbInstance.XInstanceBoardFj))
                    End If
                Next

                ' Instances with the same FullName share one row. The same grouping is repeated
                ' for the other two lists below.
                Dim SoftUpB As New Collection
                For Each soft In SoftUpBoards
                    Dim data = New Data(soft.FullName, soft.FullName, soft.GetEntity)
                    If SoftUpB.Contains(data.Name) Then
                        Dim list = CType(SoftUpB(data.Name), List(Of Data))
                        list.Add(data)
                    Else
                        Dim listSoftData As New List(Of Data)
                        listSoftData.Add(data)
                        SoftUpB.Add(listSoftData, data.Name)
                    End If
                Next

                For Each list As List(Of Data) In SoftUpB
                    listCheckNode.Add(New CheckNode(list, Nothing, GetMaxId, -3))
                Next

                Dim SoftCurrB As New Collection
                For Each slab In SoftCurrBoards
                    Dim data = New Data(slab.FullName, slab.FullName, slab.GetEntity)
                    If SoftCurrB.Contains(data.Name) Then
                        Dim list = CType(SoftCurrB(data.Name), List(Of Data))
                        list.Add(data)
                    Else
                        Dim listSoftData As New List(Of Data)
                        listSoftData.Add(data)
                        SoftCurrB.Add(listSoftData, data.Name)
                    End If
                Next

                For Each list As List(Of Data) In SoftCurrB
                    listCheckNode.Add(New CheckNode(list, Nothing, GetMaxId, -2))
                Next

                Dim SoftDownB As New Collection
                For Each Pnt In SoftDownBoards
                    Dim data = New Data(Pnt.FullName, Pnt.FullName, Pnt.GetEntity)
                    If SoftDownB.Contains(data.Name) Then
                        Dim list = CType(SoftDownB(data.Name), List(Of Data))
                        list.Add(data)
                    Else
                        Dim listSoftData As New List(Of Data)
                        listSoftData.Add(data)
                        SoftDownB.Add(listSoftData, data.Name)
                    End If
                Next

                For Each list As List(Of Data) In SoftDownB
                    listCheckNode.Add(New CheckNode(list, Nothing, GetMaxId, -1))
                Next
            End If

            Dim listSlabChildNode = Classification(listCheckNode)
            Return GetChildNode(listSlabChildNode)
        End Function

#End Region

#Region "门窗洞"

        ''' <summary>
        ''' Door, window and hole dimensions come from FindDoorWindowHoleDim instead of a text
        ''' filter. Each result gives the displayed Text and its text entity, and AddText drops the
        ''' texts it rejects.
        ''' </summary>
        Private Function GetDoorWindowHoleDimetion(type As String, parentId As Integer) As List(Of CheckNode)
            mSameTextEntityCalss = New SameTextEntityCalss
            Dim drList = mIDGroupManage.GetIDGroups(FloorNum, type)
            If drList Is Nothing Then
                Return New List(Of CheckNode)
            End If

            '获取coordinateDim数据
            Dim listCptData As New List(Of Data)
            Dim findDWHDim As New FindDoorWindowHoleDim
            Dim listDWHDim = findDWHDim.GetDoorWindowHoleDim(drList)
            ' Returns Nothing rather than an empty list. GetBoundData checks for Nothing, and
            ' TraverseCheckNode returns False for it.
            If (listDWHDim Is Nothing) Then
                Return Nothing
            ElseIf (listDWHDim.Count = 0) Then
                Return Nothing
            Else
                For Each itm In listDWHDim
                    If Not mSameTextEntityCalss.AddText(itm.EntityText) Then
                        Continue For
                    End If

                    ' Both Name and FullName become itm.Text, which GetColumnCheckNodes compares
                    ' with the symbol Name.
                    Dim eData = New Data(itm.Text, itm.EntityText)
                    listCptData.Add(eData)
                Next
            End If

            ' The group name uses the fixed component name, whatever type was passed in.
            Dim typeName = "共用XX系列标准图集" & FloorNum & "DoorWindowHole"
            Dim ents = GetAllEntity1(typeName)
            Dim listBaseData As New List(Of Data)
            If ents Is Nothing OrElse ents.Count = 0 Then
                Return New List(Of CheckNode)
            Else
                '用于根据空文字查找到所对应构件
                For Each itm In ents
                    Dim BlockName = XComponentParam.GetBlockName(m_DbM.CptCadObj, itm.ObjectID)
                    Dim Symble = m_DbM.MxDraw.HandleToXSymble(BlockName)
                    If Symble Is Nothing Then
                        Continue For
                    End If
                    Dim basedata = New Data(Symble.Name, Symble.FullName, itm)
                    listBaseData.Add(basedata)
                Next
            End If

            Return GetColumnCheckNodes(listBaseData, listCptData, parentId)
        End Function

#End Region

#Region "筏板基础"
        ''' <summary>
        ''' Same grouping as the board collector, for a single component type. Rows are placed under
        ''' parentId.
        ''' </summary>
        Private Function GetRaftFoundationBoardCheckNode(type As String, parentId As Integer) As List(Of CheckNode)
            Dim listCheckNode As New List(Of CheckNode)
            Dim listType = "共用XX系列标准图集" & FloorNum & type
            Dim ents = GetAllEntity1(listType)

            If ents.Count <> 0 Then
                Dim listRaftBoard As New List(Of XInstanceRaftFoundationBoard)
                For Each itm In ents
                    Dim eInstanceR = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, itm)
                    If eInstanceR.ComponentType = "RaftFoundationBoard" Then
                        ' The result of CreateAttrBase is added through an implicit conversion to
                        ' XInstanceRaftFoundationBoard.
                        listRaftBoard.Add(eInstanceR)
                    End If
                Next

                Dim RaftFB As New Collection
                For Each raft As XInstanceRaftFoundationBoard In listRaftBoard
                    Dim data = New Data(raft.FullName, raft.FullName, raft.GetEntity)
                    If RaftFB.Contains(data.Name) Then
                        Dim list = CType(RaftFB(data.Name), List(Of Data))
                        list.Add(data)
                    Else
                        Dim listR As New List(Of Data)
                        listR.Add(data)
                        RaftFB.Add(listR, data.Name)
                    End If
                Next

                For Each listr As List(Of Data) In RaftFB
                    listCheckNode.Add(New CheckNode(listr, Nothing, GetMaxId, parentId))
                Next
            End If

            Dim listRFChildNode = Classification(listCheckNode)
            Return GetChildNode(listRFChildNode)
        End Function

#End Region

#Region "节点处理"

        ''' <summary>
        ''' Builds child rows for each data row and returns them ahead of the data rows that remain.
        ''' The index advances only when the current row stays, because RemoveAt shifts the next row
        ''' into the same slot.
        ''' </summary>
        Private Function GetChildNode(listCheckNode As List(Of CheckNode)) As List(Of CheckNode)
            Dim listCheckNode1 As New List(Of CheckNode)

            Dim nodeCont As Integer = 0
            Do Until nodeCont > listCheckNode.Count - 1
                Dim isChild As Boolean = False

                Dim node = listCheckNode(nodeCont)

                Dim listBaseData As New List(Of Data)
                If node.ListBaseData IsNot Nothing Then
                    For Each itm In node.ListBaseData
                        ' Annotations tagged CcRemove with GeogRoadHead do not count as remaining.
                        If GraphicFilterTagged.IsTagged(itm.pEnt, "CcRemove", ETaggedType.GeogRoadHead) Then
                            Continue For
                        End If

                        listBaseData.Add(itm)
                    Next
                End If

                If listBaseData.Count > 0 Then
                    ' Example: three texts, one of them tagged, give a child row "剩余:2)" whose
                    ' parent is this row. IsNoUsedName looks for exactly this prefix.
                    listCheckNode1.Add(New CheckNode("剩余:" & listBaseData.Count & ")", listBaseData, GetMaxId, node.ID))

                    isChild = True
                Else
                    ' A row left with neither remaining texts nor blocks is dropped, whatever
                    ' isAll says.
                    If node.ListCptData.Count = 0 Then
                        listCheckNode.RemoveAt(nodeCont)
                        Continue Do
                    End If
                End If

                '分类颜色
                Dim listErrType As New List(Of KeyValuePair(Of List(Of Data), String))
                For Each itm As Data In node.ListCptData
                    ' GetErrorTypeName can list several types separated by commas, and an entity
                    ' is added under each one. Counts across error rows can therefore exceed the
                    ' number of entities. Entities with no error type add nothing.
                    Dim strErrType = CptErrorTypeUtil.GetErrorTypeName(itm.pEnt)
                    If (String.IsNullOrWhiteSpace(strErrType)) Then
                        Continue For
                    End If
                    Dim liststrErrTypes As String() = strErrType.Split(","c)
                    For j As Integer = 0 To liststrErrTypes.Length - 1
                        Dim isNotContains As Boolean = False
                        For Each itm1 In listErrType
                            If itm1.Value = liststrErrTypes(j) Then
                                itm1.Key.Add(itm)
                                isNotContains = True
                                Exit For
                            End If
                        Next

                        ' A type seen for the first time starts a new group, so listErrType keeps
                        ' the order in which types were first seen.
                        If Not isNotContains Then
                            Dim listData As List(Of Data) = New List(Of Data)
                            listData.Add(itm)
                            listErrType.Add(New KeyValuePair(Of List(Of Data), String)(listData, liststrErrTypes(j)))
                        End If
                    Next
                Next

                If listErrType.Count > 0 Then
                    isChild = True
                    For Each kv In listErrType
                        listCheckNode1.Add(
                            New CheckNode(kv.Value & "(" & kv.Key.Count & ")", kv.Key, GetMaxId, node.ID))
                    Next
                End If

                ''当是否为全部条件时
                If Not isAll Then
                    ''是否有子节点
                    If Not isChild Then
                        '移除没有子节点的节点
                        listCheckNode.RemoveAt(nodeCont)
                        Continue Do
                    End If
                End If

                nodeCont = nodeCont + 1
            Loop

            ' Child rows come first in the result, followed by the remaining data rows in sorted
            ' order.
            listCheckNode1.AddRange(listCheckNode)

            Return listCheckNode1
        End Function

        ''' <summary>
        ''' 对节点进行排序按字母顺序排序   按顺序排列
        ''' </summary>
        ''' <param name="listCheckNode"></param>
        ''' <returns></returns>
        Private Function Classification(ByVal listCheckNode As List(Of CheckNode)) As List(Of CheckNode)
            ' Nothing in gives Nothing out. Otherwise the sorting is left to
            ' SortObjClass.SortObject with the key "strFullName".
            If (listCheckNode Is Nothing) Then
                Return Nothing
            End If
            ''字符串排序
            Return SortObjClass.SortObject(listCheckNode, "strFullName")
        End Function

        ''' <summary>
        ''' Splits names into ordered leaf groups by removing one token at a time: a run of digits
        ''' or a single other character. Example: "KL2", "KL10" and "L1" split into a "K" and an "L"
        ''' group, the "K" group splits again by "L", then by "2" and "10", giving KL2, KL10, L1.
        ''' Single-item lists are final, and names that run out go out as one group ahead of their
        ''' siblings.
        ''' </summary>
        Private Sub Classification(ByVal listGj As List(Of CheckNodeData),
                                   ByRef listAllGj As List(Of List(Of CheckNodeData)))
            If listGj.Count = 1 Then
                listAllGj.Add(listGj)
            Else
                Dim listNoNameGj As List(Of CheckNodeData) = New List(Of CheckNodeData)
                ' ClassGroup consumes one token from each strName, so the items lose their
                ' original names as this proceeds.
                Dim listAllMatch = ClassGroup(listGj, listNoNameGj)
                If Not listNoNameGj Is Nothing Then
                    If listNoNameGj.Count > 0 Then
                        listAllGj.Add(listNoNameGj)
                    End If
                End If

                If Not listAllMatch Is Nothing Then
                    If listAllMatch.Count > 0 Then
                        For Each itm1 In listAllMatch
                            Classification(itm1, listAllGj)
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes one token from each item, groups items by that token, sets aside items whose
        ''' name is used up, and sorts the groups with SortGroup.
        ''' </summary>
        Private Function ClassGroup(ByVal listGj As List(Of CheckNodeData),
                                    ByRef listNoNameGj As List(Of CheckNodeData)) _
            As List(Of List(Of CheckNodeData))
            If listGj Is Nothing Then
                Return Nothing
            End If
            Dim listAllMatch As List(Of List(Of CheckNodeData)) = New List(Of List(Of CheckNodeData))
            For Each itm1 As CheckNodeData In listGj
                If itm1 Is Nothing Then
                    Continue For
                End If

                ' tempName is the same object as itm1, so GetMatchStr changes the caller's item in
                ' place.
                Dim tempName As CheckNodeData = itm1

                GetMatchStr(tempName)

                ' An empty token means the name is used up. Having matched every earlier token,
                ' these items all carry the same name.
                If tempName.temStr = "" Then
                    listNoNameGj.Add(itm1)
                    Continue For
                End If
                Dim isNotContains As Boolean = False
                For Each itm2 In listAllMatch
                    ' Each item is compared with every group's first token in a linear scan.
                    ' Tokens match by exact, case-sensitive text.
                    If itm2(0).temStr = tempName.temStr Then
                        itm2.Add(tempName)
                        isNotContains = True
                        Exit For
                    End If
                Next
                If Not isNotContains Then
                    Dim listGjData As List(Of CheckNodeData) = New List(Of CheckNodeData)
                    listGjData.Add(itm1)
                    listAllMatch.Add(listGjData)
                End If
            Next

            If listAllMatch.Count > 1 Then
                Dim sortGroup As SortGroup = New SortGroup
                listAllMatch.Sort(sortGroup)
            End If
            Return listAllMatch
        End Function

        ''' <summary>
        ''' A leading digit takes the whole run of digits: "12KL3" gives temStr "12" and strName
        ''' "KL3". Otherwise one character is taken: "KL3" gives "K" and "L3". A one-character name
        ''' leaves strName empty. VB treats Nothing as equal to "", so a Nothing name also yields an
        ''' empty token.
        ''' </summary>
        Private Sub GetMatchStr(gj As CheckNodeData)
            If gj.strName = "" Then
                gj.temStr = ""
            Else
                Dim isNum As Boolean = IsNumeric(gj.strName.First)
                If isNum Then
                    ' The first character is a digit, so the first match of the pattern starts at
                    ' position 0 and covers the whole leading run.
                    Dim match As Match = Regex.Match(gj.strName, "[0-9]+")
                    gj.temStr = match.Value
                    Dim length As Integer = match.Value.Length
                    gj.strName = Mid(gj.strName, length + 1)
                Else
                    gj.temStr = gj.strName.First
                    gj.strName = Mid(gj.strName, 2)
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
