' Wraps one MxDraw control and keeps an in-memory cache of symbol definitions (XSymble), grouped
' first by component type and then by floor, alongside the drawing entities that represent them.
' The constructor loads the cache from custom entities already in the drawing. The Create methods
' validate input, then either reuse a cached symbol with the same composite name or build and
' register a new one. The delete, copy and clear methods keep the cache, the symbol entity and its
' instance entities in step. Cache additions can raise AddXSymbleEnd and deletions raise
' XSymbleDelete, so the UI can refresh. The naming helpers scan one floor's cached symbols to
' propose the next numbered name, and the tree and classification helpers turn cached symbols into
' ordered node lists.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble
Imports AxMxDrawXLib
Imports FenreNexCommon
Imports FenreNexCommon.Geometry
Imports RaldaZa.MxBase.Layer
Imports System.Text.RegularExpressions
Imports RegexLib

Public Class MxDrawEx
    ''' <summary>
    ''' The control that every drawing query, erase and layer call in this class goes through;
    ''' several methods call MakeCurrentOcx on it before running GraphicFilter queries or erasing
    ''' entities.
    ''' </summary>
    Private CadObj As AxMxDrawXLib.AxMxDrawX


    ''' <summary>
    ''' Two-level cache. Keys are component type strings, and each value is a Collection keyed by
    ''' the floor id as text, whose values are XSymbleArray lists. In the shown code only AddXSymble
    ''' adds keys, and RefreshXSymble clears everything.
    ''' </summary>
    Private mCacheCol As New Collection

    ''' <summary>
    ''' Optional colour table read when a symbol's instance layer has to be created; when it is
    ''' Nothing, CreateNewXSymbleEnd creates a gray layer instead.
    ''' </summary>
    Friend ComponentData As DB.GjColor

    ''' <summary>
    ''' Working record for the name classification helpers. strName holds the part of the name that
    ''' GetMatchStr has not yet consumed, and temStr holds the feature it cut off most recently,
    ''' which ClassGroup groups on and SortGroup compares.
    ''' </summary>
    Private Class XsymbleData
        Public pXSymble As XSymble
        Public strName As String
        Public temStr As String
    End Class

    ''' <summary>
    ''' Orders groups of XsymbleData by the temStr of each group's first element. Numeric features
    ''' come first in ascending numeric order, then features matching LevelName.ChineseDou in
    ''' case-insensitive order, then everything else, which compares equal.
    ''' </summary>
    Private Class SortGroup
        Implements IComparer(Of List(Of XsymbleData))

        Public Function Compare(ByVal x As List(Of XsymbleData), ByVal y As List(Of XsymbleData)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.List(Of XsymbleData)).Compare
            ' A missing group compares equal to anything, so it has no fixed place after sorting.
            If x Is Nothing OrElse y Is Nothing Then
                Return 0
            End If

            ' The first element can stand for the whole group because ClassGroup only puts items
            ' with identical temStr together.
            If IsNumeric(x(0).temStr) Then

                If IsNumeric(y(0).temStr) Then
                    ' Comparing as numbers puts "3" before "12", whereas an ordinal string
                    ' comparison would put "12" first.
                    Dim tX As Integer = CInt(x(0).temStr)
                    Dim tY As Integer = CInt(y(0).temStr)
                    If tX > tY Then
                        Return 1
                    ElseIf tX < tY Then
                        Return -1
                    Else
                        Return 0
                    End If
                Else
                    ' A numeric feature always sorts ahead of a non-numeric one; the mirror case
                    ' is handled just below.
                    Return -1
                End If
            Else
                If IsNumeric(y(0).temStr) Then
                    Return 1
                Else

                    '若均为汉字开头
                    If Text.RegularExpressions.Regex.IsMatch(x(0).temStr, LevelName.ChineseDou) Then
                        If Text.RegularExpressions.Regex.IsMatch(y(0).temStr, LevelName.ChineseDou) Then
                            ' LCase on both sides makes Latin letters compare without regard to
                            ' case; the > and < string operators follow the project's Option
                            ' Compare setting.
                            If LCase(x(0).temStr) > LCase(y(0).temStr) Then
                                Return 1
                            ElseIf LCase(x(0).temStr) < LCase(y(0).temStr) Then
                                Return -1
                            Else
                                Return 0
                            End If
                        Else
                            ' Among non-numeric features, one that matches LevelName.ChineseDou
                            ' sorts ahead of one that does not.
                            Return -1
                        End If

                    Else
                        If Text.RegularExpressions.Regex.IsMatch(y(0).temStr, LevelName.ChineseDou) Then
                            Return 1
                        Else
                            ' Two features that are neither numeric nor pattern matches compare
                            ' equal, and List.Sort is not stable, so their relative order is not
                            ' preserved.
                            Return 0
                        End If

                    End If


                End If


            End If

        End Function
    End Class

    ''' <summary>
    ''' 刷新参数
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RefreshParam As RefreshParam

    ''' <summary>
    ''' dll放入cad内创建标识时激发
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddXSymbleEnd(ByVal drawEx As Object, ByVal e As RenraRio.CxEvent.AddXSymbleEndArgs)
    ''' <summary>
    ''' 外部激发标识移除已创建标识事件
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub RaiseXSymbleDelete(ByVal obj As Object, ByVal e As RenraRio.CxEvent.XSymbleDeleteEventArgs)
        ' RefreshLayerManage runs before the event is raised, so handlers run after that refresh
        ' has finished.
        m_DbM.RefreshLayerManage()
        RaiseEvent XSymbleDelete(obj, e)
    End Sub

    Public Event XSymbleDelete(ByVal obj As Object, ByVal e As RenraRio.CxEvent.XSymbleDeleteEventArgs)

    Public Sub RaiseAddXSymbleEnd(ByVal obj As Object, ByVal e As RenraRio.CxEvent.AddXSymbleEndArgs)
        ' Callers may leave RefreshParam empty; it is filled from this instance's current
        ' RefreshParam so that handlers receive the instance's parameters.
        If e.RefreshParam Is Nothing Then
            e.RefreshParam = RefreshParam
        End If
        RaiseEvent AddXSymbleEnd(obj, e)

    End Sub

    ''' <summary>
    ''' 初始化dll对象
    ''' 必须初始化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal cadObj As AxMxDrawXLib.AxMxDrawX)
        ' RefreshParam must exist before RefreshXSymble runs, because the AddXSymbleEnd event it
        ' raises carries this value.
        Me.RefreshParam = New RefreshParam()
        Me.CadObj = cadObj
        ' The cache is filled during construction, so lookups and Create calls work on the
        ' drawing's existing symbols straight away.
        Me.RefreshXSymble()


    End Sub

    ''' <summary>
    ''' 刷新所有的XSymble对象
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshXSymble()
        ' The control is made current before the filter query, and the cache is cleared so that a
        ' reload does not add the same symbols to the arrays a second time.
        Me.CadObj.MakeCurrentOcx()
        mCacheCol.Clear()
        ' Every entity GetAllEntity1 returns for the "MxCAD_Instance" layer name is walked as a
        ' custom entity. Only entities whose Guid equals the symbol module Guid are turned into
        ' cache entries.
        Dim list As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1("MxCAD_Instance")
        Dim sy As XDbSymble.XSymble = Nothing
        For Each gj As MxDrawCustomEntity In list
            If gj.Guid = GjGuidConfig.XSymbleModuleGuid Then
                Dim pSymble As XDbSymble.XSymble = XElementCreate.CreateXSymbleByCustom(CadObj, gj)
                If pSymble IsNot Nothing Then
                    ' False suppresses one event per symbol; a single AddXSymbleEnd is raised
                    ' after the loop instead.
                    Me.AddXSymble(pSymble, False)
                End If
                ' Matching symbol entities are hidden after loading, even when
                ' CreateXSymbleByCustom could not build an XSymble from them.
                If gj.Visible Then
                    gj.Visible = False
                End If
                ' Keeps the first symbol that was built successfully; that symbol is the one
                ' reported in the final event.
                If sy Is Nothing Then
                    sy = pSymble
                End If

            End If

        Next
        ' Raised even when nothing matched, in which case the event carries a null symbol.
        RaiseEvent AddXSymbleEnd(Me, New RenraRio.CxEvent.AddXSymbleEndArgs(sy, Me.RefreshParam))
    End Sub

    ''' <summary>
    ''' 动态获取构件实例
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXInstace(ByVal type As String, ByVal floorId As Integer) As List(Of XInstance)
        Dim list As New List(Of XInstance)
        ' The layer name joins the prefix, the floor and the type with no separator. For example,
        ' floorId 3 with type "T" gives "MxCAD_Instance_3T", the same pattern that
        ' DeleteByComponentType and CopyInstanceTo build.
        Dim layername As String = "MxCAD_Instance_" + floorId.ToString() + type
        Dim listIns As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(layername)
        For Each pIns As MxDrawXLib.MxDrawEntity In listIns
            ' Entities that CreateAttrBase cannot wrap come back as Nothing and are skipped, so
            ' the result can be shorter than the entity list.
            Dim xIns As XDbInstance.XInstance = XElementCreate.CreateAttrBase(CadObj, pIns)
            If xIns Is Nothing Then
                Continue For
            Else
                list.Add(xIns)
            End If
        Next
        Return list
    End Function

    Public Function GetXInstaceByBox(ByVal type As String, ByVal floor As Integer, ByVal cxBox As Box.CxBox, Optional ByVal mxStyle As MxFilterStyle = MxFilterStyle.Pick) _
        As List(Of XInstance)

        ' Uses the same layer naming as GetXInstace. Only entities that GetEntityOfRect finds
        ' between the box's minimum and maximum corners on that layer are considered.
        Dim layerName As String = "MxCAD_Instance_" + floor.ToString + type
        Dim listIns As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfRect(cxBox.mMinPt, cxBox.mMaxPt, layerName)

        Dim list As New List(Of XInstance)
        For Each pIns As MxDrawEntity In listIns
            Dim xIns As XDbInstance.XInstance = XElementCreate.CreateAttrBase(CadObj, pIns)
            If xIns Is Nothing Then
                Continue For
            Else
                list.Add(xIns)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' 必须含有XSymbleArray缓存列表
    ''' </summary>
    ''' <param name="sy"></param>
    ''' <remarks></remarks>
    Private Sub AddXSymble(ByVal sy As XDbSymble.XSymble, Optional ByVal noticeUi As Boolean = True)
        ' These are the keys for the two cache levels. FloorId is stored as a String here, and the
        ' lookups elsewhere use floorNum.ToString, so floor 3 is filed under "3" either way.
        Dim name As String = sy.ComponentType
        Dim id As String = sy.FloorId
        Dim fullName As String = sy.FullName
        ' For a known type, the floor array is reused or created. The Contains check comes first
        ' because Collection.Add throws on a duplicate key.
        If mCacheCol.Contains(name) Then
            Dim ary As XSymbleArray = Nothing
            Dim col2 As Collection = mCacheCol(name)
            If col2.Contains(id) Then
                ary = col2(id)
            Else
                ary = New XSymbleArray
                col2.Add(ary, id)
            End If
            ary.Add(sy)
        Else
            ' For a new type, the array, the floor collection and the type entry are built
            ' together, so a type key starts life with one floor entry.
            Dim ary As New XSymbleArray
            ary.Add(sy)
            Dim col2 As New Collection
            col2.Add(ary, id)
            mCacheCol.Add(col2, name)
        End If
        
        ' The Create paths pass True so the UI hears about each new symbol; RefreshXSymble passes
        ' False and raises one event itself.
        If noticeUi Then
            RaiseEvent AddXSymbleEnd(Me, New RenraRio.CxEvent.AddXSymbleEndArgs(sy, Me.RefreshParam))
        End If

    End Sub

    ''' <summary>
    ''' 配置创建
    ''' </summary>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Private Sub CreateNewXSymbleStart(ByRef name As String, ByVal floorId As Integer)
        ' This guard is shared by the Create methods, and each calls it before any cache lookup,
        ' so invalid input throws rather than returning Nothing. A whitespace-only name is
        ' rejected like an empty one.
        If String.IsNullOrWhiteSpace(name) Then
            Throw New Exception("名称不能为空！")
        End If

        ' Floor 0 means "no floor" elsewhere (GetXSymble returns Nothing for it), so it is refused
        ' here.
        If floorId = 0 Then
            Throw New Exception("楼层不能为空！")
        End If

        ' Names that RegexClass.IsCantainsRvtUserlessChar flags are rejected; the exception
        ' message lists the characters involved.
        If BelneVia.RegexClass.IsCantainsRvtUserlessChar(name) Then
            Throw New Exception("不可用字符串：/t,%,{,},\n,\t,\\,\f,\v,\a,\r,/n等!")

        End If


    End Sub


    Public Sub CreateNewXSymbleEnd(ByVal sy As XDbSymble.XSymble, Optional ByVal noticeUi As Boolean = True)
        '如果图层图不存在,则此处增加
        Dim layerName As String = sy.GetInstanceLayer()
        If RaldaZa.MxBase.Layer.LayerOperate.IsHaveLayer(CadObj, layerName) = False Then
            ' With no colour table, the new layer is gray.
            If ComponentData Is Nothing Then
                Dim color As New MxDrawXLib.MxDrawMcCmColor
                color.SetRGB(System.Drawing.Color.Gray.R, System.Drawing.Color.Gray.G, System.Drawing.Color.Gray.B)
                RaldaZa.MxBase.Layer.LayerOperate.CreateLayer(CadObj, layerName, color, False)
            Else
                Dim item As DB.GjColorItem
                ' With a colour table that has no entry for this component type, no layer is
                ' created, but the symbol is still cached below.
                item = ComponentData.GetGjColorItemByType(sy.ComponentType)
                If Not item Is Nothing Then
                    Dim co As System.Drawing.Color = item.GetColor()
                    Dim pColor As New MxDrawXLib.MxDrawMcCmColor
                    pColor.SetRGB(co.R, co.G, co.B)
                    RaldaZa.MxBase.Layer.LayerOperate.CreateLayer(CadObj, layerName, pColor, False)
                End If
            End If
        End If

        ' Registration comes after layer creation, so an AddXSymbleEnd handler already finds the
        ' symbol's layer in the drawing whenever one was created.
        AddXSymble(sy, noticeUi)
    End Sub

    ''' <summary>
    ''' Removes one symbol from the cache only; the drawing entity and its instances are left for
    ''' the caller to erase. If the type or floor is not cached, nothing happens.
    ''' </summary>
    Private Sub DeleteXSmyble(ByVal componentType As String, ByVal floorNum As Integer, ByVal name As String)
        '此处含有一个Delete操作

        If mCacheCol.Contains(componentType) Then
            Dim ary As XSymbleArray = Nothing
            Dim col2 As Collection = mCacheCol(componentType)
            ' The integer floor becomes its text key for both Contains and the indexer, which
            ' matches how AddXSymble stored it.
            If col2.Contains(floorNum) Then
                ary = col2(floorNum.ToString)
                ary.Delete(name)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lookup by type, floor and the composite name that the Create methods build with TextUtil.
    ''' Floor 0, or any missing cache level, gives Nothing; otherwise the floor's XSymbleArray
    ''' resolves the name.
    ''' </summary>
    Private Function GetXSymble(ByVal componentType As String, ByVal floorNum As Integer, ByVal name As String) As XDbSymble.XSymble
        If floorNum = 0 Then
            '没有指定楼层 
            Return Nothing
        End If
        If mCacheCol.Contains(componentType) Then
            Dim ary As XSymbleArray = Nothing
            Dim col2 As Collection = mCacheCol(componentType)
            If col2.Contains(floorNum) Then
                ary = col2(floorNum.ToString)
            Else
                Return Nothing
            End If
            If ary Is Nothing Then
                Return Nothing
            End If
            Return ary.GetXSymble(name)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 创建矩形柱XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="b"></param>
    ''' <param name="h"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleRectColunm(ByVal name As String, ByVal floor As Integer, ByVal b As Integer, ByVal h As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleColunmRect

        ' Validation runs first and throws for an empty name, floor 0 or disallowed characters.
        CreateNewXSymbleStart(name, floor)

        ' The reuse key combines name, b and h through CreateRectPoleName, so the same name with
        ' other dimensions makes a separate symbol. If the entry under the key is not rectangular,
        ' TryCast yields Nothing and a new symbol is added next to it.
        Dim sy As XSymbleColunmRect = TryCast(GetXSymble(ComponentNameType.ColunmType, floor, TextUtil.CreateRectPoleName(name, b, h)), XSymbleColunmRect)
        If sy IsNot Nothing Then
            Return sy
        End If
        sy = New XSymbleColunmRect(CadObj, name, floor, b, h)

        ' Registration raises AddXSymbleEnd before StructureType is assigned on the next line, so
        ' handlers see the symbol before that label is set.
        CreateNewXSymbleEnd(sy, True)
        sy.StructureType = "矩形柱"
        ' Passes the name and the structure type to the filter returned by
        ' GetColumnTypeFilter(True); the Boolean result of Contains is not used.
        FilterClassUtil.GetColumnTypeFilter(True).Contains(name, sy.StructureType)
        Return sy
    End Function

    ''' <summary>
    ''' 创建圆形柱XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleCircleColunm(ByVal name As String, ByVal floor As Integer, ByVal r As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleColunmCircle
        CreateNewXSymbleStart(name, floor)


        '圆形柱查找条件
        ' 1｡以名称基  础、相同楼层，相同厚度，相同梁跨 作为联合查询条件 
        ' 2｡还需判断已有标识对象是圆形柱
        Dim sy As XSymbleColunmCircle = TryCast(GetXSymble(ComponentNameType.ColunmType, floor, TextUtil.CreateCirlePoleName(name, r)), XSymbleColunmCircle)
        ' The lookup above used name and r as the key, so a circular column with the same name but
        ' another radius is created separately.
        If sy IsNot Nothing Then
            Return sy
        End If

        sy = New XSymbleColunmCircle(CadObj, name, floor, r)

        CreateNewXSymbleEnd(sy, True)
        ' As with rectangular columns, the label is set only after the creation event has already
        ' been raised.
        sy.StructureType = "圆形柱"
        FilterClassUtil.GetColumnTypeFilter(True).Contains(name, sy.StructureType)

        Return sy
    End Function

    ''' <summary>
    ''' 创建特殊柱
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleSpecialColunm(ByVal name As String, ByVal floor As Integer, ByVal profile As MxDrawPolyline, Optional ByVal isCover As Boolean = False) _
        As XSymbleColunmSpecial
        CreateNewXSymbleStart(name, floor)

        ' The special column key depends on the name alone, so a later call with the same name but
        ' another profile returns the first symbol unchanged.
        Dim sy As XSymbleColunmSpecial = TryCast(GetXSymble(ComponentNameType.ColunmType, floor, TextUtil.CreateSpecialPoleName(name)), XSymbleColunmSpecial)
        If sy IsNot Nothing Then
            Return sy
        End If
        sy = New XSymbleColunmSpecial(CadObj, name, floor, profile)

        CreateNewXSymbleEnd(sy, True)
        sy.StructureType = "特殊柱"
        FilterClassUtil.GetColumnTypeFilter(True).Contains(name, sy.StructureType)
        Return sy
    End Function


    ''' <summary>
    ''' 创建独立柱
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="profile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleColunm(ByVal name As String, ByVal floor As Integer, ByVal profile As MxDrawPolyline) As XSymbleColunm
        ' Profiles for which GetRatateDirection returns True are reversed. The reversed profile is
        ' also the one classified and, for special shapes, stored.
        If MxMath.PolylineUtil.GetRatateDirection(profile) Then
            profile = MxMath.PolylineUtil.Reverse(profile)
        End If
        ' Validation runs after the reversal but before any geometry work or symbol creation.
        CreateNewXSymbleStart(name, floor)
        ' Classification into rectangle, circle or special shape decides which typed Create method
        ' builds the symbol; a profile that fits none of them returns Nothing below.
        Dim g As FenreNexCommon.Geometry.CxGeometry = FenreNexCommon.Geometry.CxGeometryUtil.CreateGeomety(profile)
        If g Is Nothing Then
            Return Nothing
        ElseIf TypeOf (g) Is FenreNexCommon.Geometry.CxRect Then
            Dim rt As FenreNexCommon.Geometry.CxRect = g
            ' Width becomes b and Length becomes h. CInt rounds halves to even, so 600.5 becomes
            ' 600 and 601.5 becomes 602, and that rounded size is part of the reuse key.
            Return CreateXSymbleRectColunm(name, floor, CInt(rt.Width), CInt(rt.Length), False)

        ElseIf TypeOf (g) Is FenreNexCommon.Geometry.CxCircle Then
            Dim c As FenreNexCommon.Geometry.CxCircle = g
            ' The radius is rounded the same way before it goes into the circular column key.
            Return CreateXSymbleCircleColunm(name, floor, CInt(c.Radius), False)
        ElseIf TypeOf (g) Is FenreNexCommon.Geometry.CxSpecial Then

            ' The possibly reversed profile is passed on unchanged.
            Return CreateXSymbleSpecialColunm(name, floor, profile, False)
        End If

        Return Nothing '暂不处理

    End Function

    ''' <summary>
    ''' 创建门XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleDoor(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal floorNum As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleDoorWindowHole
        ' Validation sees the name as given. 宽 and 高 are replaced afterwards, so "M宽900" is both
        ' looked up and stored as "MW900".
        CreateNewXSymbleStart(name, floorNum)
        name = name.Replace("宽", "W").Replace("高", "H")
        ' The cast is to the shared base class, so any wall-hole symbol with the same name, width
        ' and height key is returned, whether it is a door or not.
        Dim sy As XSymbleDoorWindowHole = TryCast(GetXSymble(ComponentNameType.WallholeType, floorNum, TextUtil.CreateMCDName(name, width, height)), XSymbleDoorWindowHole)
        If sy IsNot Nothing Then
            Return sy
        End If

        sy = New XSymbleDoor(CadObj, name, floorNum, width, height)
        ' Doors are registered under WallholeType, because that is what the new symbol reports as
        ' its ComponentType to AddXSymble.
        CreateNewXSymbleEnd(sy, True)
        sy.StructureType = "门"
        FilterClassUtil.GetMCDTypeFilter(True).Contains(name, sy.StructureType)
        Return sy
    End Function

    ''' <summary>
    ''' 创建窗XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleWindow(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal floorNum As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleDoorWindowHole
        CreateNewXSymbleStart(name, floorNum)
        name = name.Replace("宽", "W").Replace("高", "H")
        ' The lookup matches CreateXSymbleDoor's: windows and doors share one key space per floor,
        ' and the first one created under a key is returned to both methods.
        Dim sy As XSymbleDoorWindowHole = TryCast(GetXSymble(ComponentNameType.WallholeType, floorNum, TextUtil.CreateMCDName(name, width, height)), XSymbleDoorWindowHole)
        If sy IsNot Nothing Then
            Return sy
        End If
        sy = New XSymbleWindow(CadObj, name, floorNum, width, height)

        CreateNewXSymbleEnd(sy, True)
        sy.StructureType = "窗"
        FilterClassUtil.GetMCDTypeFilter(True).Contains(name, sy.StructureType)
        Return sy
    End Function

    ''' <summary>
    ''' 创建预留洞XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="floor"> </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleIFFirst(ByVal name As String, ByVal floor As Integer, ByVal a1 As Integer, ByVal b1 As Integer, ByVal h1 As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleIFFirst
        CreateNewXSymbleStart(name, floor)
        ' For an Integer, floor = Nothing is the same as floor = 0. CreateNewXSymbleStart has
        ' already thrown for an empty name or floor 0, so only a non-positive dimension reaches
        ' the Nothing return.
        If a1 <= 0 OrElse b1 <= 0 OrElse h1 <= 0 OrElse floor = Nothing OrElse name Is Nothing OrElse name = "" Then
            Return Nothing
        End If

        ' The key uses only a1 and b1, so IF symbols with the same name and base size but a
        ' different h1 share one key.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
        Dim sy As XSymbleIFFirst = TryCast(syOld, XSymbleIFFirst)
        ' When the key holds a symbol of another class, that symbol is removed from the cache (its
        ' drawing entity stays) and replaced by a new one of this class; a symbol already of this
        ' class is returned as it is.
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
            End If
            sy = New XSymbleIFFirst(CadObj, floor, name, a1, b1, h1)
            CreateNewXSymbleEnd(sy, True)
            ' StructureType is the component type constant itself, whereas columns, doors and
            ' walls get a separate display label.
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建任意梯形通用洞
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="a1"></param>
    ''' <param name="b1"></param>
    ''' <param name="h1"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleIFSecond(ByVal name As String, ByVal floor As Integer, ByVal a1 As Integer, ByVal b1 As Integer, ByVal h1 As Integer, ByVal a2 As Integer, ByVal b2 As Integer, ByVal h2 As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleIFSecond
        CreateNewXSymbleStart(name, floor)

        ' Every second-level dimension must be positive as well; otherwise Nothing comes back
        ' without creating anything.
        If floor = Nothing OrElse name Is Nothing OrElse name = "" OrElse a1 <= 0 OrElse b1 <= 0 OrElse h1 <= 0 _
            OrElse a2 <= 0 OrElse b2 <= 0 OrElse h2 <= 0 Then
            Return Nothing
        End If

        ' The key again ignores h1 and all second-level values, so a second-level change under the
        ' same name and base size returns the existing symbol.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
        Dim sy As XSymbleIFSecond = TryCast(syOld, XSymbleIFSecond)
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
            End If
            sy = New XSymbleIFSecond(CadObj, floor, name, a1, b1, h1, a2, b2, h2)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建倒梯形通用洞
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="a1"></param>
    ''' <param name="b1"></param>
    ''' <param name="h1"></param>
    ''' <param name="a2"></param>
    ''' <param name="b2"></param>
    ''' <param name="h2"></param>
    ''' <param name="a3"></param>
    ''' <param name="b3"></param>
    ''' <param name="h3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleIFThired(ByVal name As String, ByVal floor As Integer, ByVal a1 As Integer, ByVal b1 As Integer, ByVal h1 As Integer, ByVal a2 As Integer, ByVal b2 As Integer, ByVal h2 As Integer, ByVal a3 As Integer, ByVal b3 As Integer, ByVal h3 As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleIFThired
        CreateNewXSymbleStart(name, floor)

        ' All nine dimensions must be positive; any zero or negative value returns Nothing.
        If floor = Nothing OrElse name Is Nothing OrElse name = "" OrElse a1 <= 0 OrElse b1 <= 0 OrElse h1 <= 0 _
            OrElse a2 <= 0 OrElse b2 <= 0 OrElse h2 <= 0 OrElse a3 <= 0 OrElse b3 <= 0 OrElse h3 <= 0 Then
            Return Nothing
        End If

        ' Only a1 and b1 enter the key, so the second and third levels cannot tell two symbols
        ' apart.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
        Dim sy As XSymbleIFThired = TryCast(syOld, XSymbleIFThired)
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
            End If
            sy = New XSymbleIFThired(CadObj, floor, name, a1, b1, h1, a2, b2, h2, a3, b3, h3)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建任意梯形通用洞
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="a1"></param>
    ''' <param name="b1"></param>
    ''' <param name="h1"></param>
    ''' <param name="a2"></param>
    ''' <param name="b2"></param>
    ''' <param name="h2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleIFSlope(ByVal name As String, ByVal floor As Integer, ByVal a1 As Integer, ByVal b1 As Integer, ByVal h1 As Integer, ByVal a2 As Integer, ByVal b2 As Integer, ByVal h2 As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleIFSlope
        CreateNewXSymbleStart(name, floor)

        ' All six dimensions must be positive before anything is looked up.
        If floor = Nothing OrElse name Is Nothing OrElse name = "" OrElse a1 <= 0 OrElse b1 <= 0 OrElse h1 <= 0 _
            OrElse a2 <= 0 OrElse b2 <= 0 OrElse h2 <= 0 Then
            Return Nothing
        End If

        ' An IF symbol of another shape class stored under this name and base size is removed from
        ' the cache and replaced below.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
        Dim sy As XSymbleIFSlope = TryCast(syOld, XSymbleIFSlope)
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
            End If
            sy = New XSymbleIFSlope(CadObj, floor, name, a1, b1, h1, a2, b2, h2)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建倒梯形通用洞
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="a1"></param>
    ''' <param name="b1"></param>
    ''' <param name="h1"></param>
    ''' <param name="a2"></param>
    ''' <param name="b2"></param>
    ''' <param name="h2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleIFInvertedPrism(ByVal name As String, ByVal floor As Integer, ByVal a1 As Integer, ByVal b1 As Integer, ByVal h1 As Integer, ByVal a2 As Integer, ByVal b2 As Integer, ByVal h2 As Integer, Optional ByVal isCover As Boolean = False) _
        As XSymbleIFInvertedPrism
        CreateNewXSymbleStart(name, floor)

        ' All six dimensions must be positive; the name and floor checks repeat what
        ' CreateNewXSymbleStart already enforced.
        If floor = Nothing OrElse name Is Nothing OrElse name = "" OrElse a1 <= 0 OrElse b1 <= 0 OrElse h1 <= 0 OrElse a2 <= 0 OrElse b2 <= 0 OrElse h2 <= 0 Then
            Return Nothing
        End If

        ' The key is built the same way as for the other IF shapes, so shape classes compete for
        ' one key and the TryCast decides whether replacement is needed.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
        Dim sy As XSymbleIFInvertedPrism = TryCast(syOld, XSymbleIFInvertedPrism)
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateRectPoleName(name, a1, b1))
            End If
            sy = New XSymbleIFInvertedPrism(CadObj, floor, name, a1, b1, h1, a2, b2, h2)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建不规则矢量洞
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleSpecialIF(ByVal name As String, ByVal floor As Integer, ByVal profile As MxDrawPolyline, Optional ByVal pThick As Integer = 400, Optional ByVal isCover As Boolean = False) As XSymbleIFSpecial
        CreateNewXSymbleStart(name, floor)
        ' The key is the name alone, and there are no dimension checks. pThick defaults to 400 and
        ' is used only when a new symbol is constructed.
        Dim syOld As XDbSymble.XSymble = GetXSymble(ComponentNameType.DljcType, floor, TextUtil.CreateSpecialPoleName(name))
        Dim sy As XSymbleIFSpecial = TryCast(syOld, XSymbleIFSpecial)
        If sy Is Nothing Then
            If syOld IsNot Nothing Then
                DeleteXSmyble(ComponentNameType.DljcType, floor, TextUtil.CreateSpecialPoleName(name))
            End If
            sy = New XSymbleIFSpecial(CadObj, floor, name, profile, pThick)

            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.DljcType
            FilterClassUtil.GetIFTypeFilter(True).Contains(name, sy.StructureType)

        End If

        Return sy
    End Function

    ''' '''<summary>
    ''' '''创建梁
    ''' '''</summary>
    ''' '''<param name="name"></param>
    ''' '''<param name="width"></param>
    ''' '''<param name="height"></param>
    ''' '''<param name="floor"></param>
    ''' '''<param name="isCover"></param>
    ''' '''<returns></returns>
    Public Function CreateXSymbleBeam(ByVal name As String, ByVal floor As Integer, ByVal width As Integer, ByVal height As Integer, Optional ByVal spanStr As String = "1",
                         Optional ByVal isCover As Boolean = False) As XSymbleBeam
        CreateNewXSymbleStart(name, floor)

        ' The key includes name, width, height and span text; spanStr defaults to "1". A missing
        ' entry, or one of another class, leads straight to creation, with no removal of the old
        ' entry.
        Dim sy As XSymbleBeam = TryCast(GetXSymble(ComponentNameType.BeamType, floor, TextUtil.CreateBeamName(name, width, height, spanStr)), XSymbleBeam)

        If sy Is Nothing Then
            sy = New XSymbleBeam(CadObj, floor, name, width, height, spanStr)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = "梁"
            FilterClassUtil.GetBeamTypeFilter(True).Contains(name, sy.StructureType)
        End If

        Return sy
    End Function

    '''<summary>
    '''创建基础梁
    '''</summary>
    '''<param name="name"></param>
    '''<param name="width"></param>
    '''<param name="height"></param>
    '''<param name="floor"></param>
    '''<param name="isCover"></param>
    '''<returns></returns>
    Public Function CreateXSymbleFoundationBeam(ByVal name As String, ByVal floor As Integer, ByVal width As Integer, ByVal height As Integer, Optional ByVal spanStr As String = "1",
                         Optional ByVal isCover As Boolean = False) As XSymbleFoundationBeam
        CreateNewXSymbleStart(name, floor)

        ' Foundation beams use the same naming helper as beams but are cached under JclType, so
        ' they never collide with ordinary beams.
        Dim sy As XSymbleFoundationBeam = TryCast(GetXSymble(ComponentNameType.JclType, floor, TextUtil.CreateBeamName(name, width, height, spanStr)), XSymbleFoundationBeam)

        If sy Is Nothing Then
            sy = New XSymbleFoundationBeam(CadObj, floor, name, width, height, spanStr)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = "基础梁"
            FilterClassUtil.GetFBTypeFilter(True).Contains(name, sy.StructureType)
        End If

        Return sy
    End Function

    ''' <summary>
    ''' 创建砖墙
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleBreakWall(ByVal name As String, ByVal floor As Integer,
                                           ByVal width As Integer, Optional ByVal isCover As Boolean = False) As XSymbleBrickWall

        CreateNewXSymbleStart(name, floor)
        ' The key is the name plus the width; brick walls are cached under BrickwallType.
        Dim sy As XSymbleBrickWall = TryCast(GetXSymble(ComponentNameType.BrickwallType, floor, TextUtil.CreateWallName(name, width)), XSymbleBrickWall)

        If sy Is Nothing Then
            sy = New XSymbleBrickWall(CadObj, floor, name, width)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = "砖墙"
            FilterClassUtil.GetBrickWallTypeFilter(True).Contains(name, sy.StructureType)
        End If


        Return sy
    End Function

    ''' <summary>
    ''' 创建核心筒墙
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleCoreWall(ByVal name As String, ByVal floor As Integer,
                                           ByVal width As Integer, Optional ByVal isCover As Boolean = False) As XSymbleCoreWall

        CreateNewXSymbleStart(name, floor)
        ' Built like brick walls but cached under CorewallType, so equal names and widths do not
        ' clash between the two wall kinds.
        Dim sy As XSymbleCoreWall = TryCast(GetXSymble(ComponentNameType.CorewallType, floor, TextUtil.CreateWallName(name, width)), XSymbleCoreWall)

        If sy Is Nothing Then
            sy = New XSymbleCoreWall(CadObj, floor, name, width)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = "核心筒墙"
            FilterClassUtil.GetCoreWallTypeFilter(True).Contains(name, sy.StructureType)
        End If


        Return sy
    End Function

    ''' <summary>
    ''' 创建板XSymble
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="floor"></param>
    ''' <param name="thick"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleBoard(ByVal name As String, ByVal floor As Integer, ByVal thick As Integer, Optional ByVal isCover As Boolean = False) As XSymbleBoard
        CreateNewXSymbleStart(name, floor)

        ' The key is the name plus the thickness. Unlike the other structural symbols, boards get
        ' no filter update after creation.
        Dim sy As XSymbleBoard = TryCast(GetXSymble(ComponentNameType.BoardType, floor, TextUtil.CreateBoardName(name, thick)), XSymbleBoard)
        If sy Is Nothing Then
            sy = New XSymbleBoard(CadObj, floor, name, thick)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.BoardType
        End If

        Return sy
    End Function

#Region "创建筏板"
    Public Function CreateXSymbleRaftFoundationBoard(ByVal name As String, ByVal floor As Integer, ByVal thick As Integer, ByVal TopLevel As Double, ByVal BottomLevel As Double, ByVal ExpendLen As Integer, Optional ByVal isCover As Boolean = False) As XSymbleRaftFoundationBoard
        CreateNewXSymbleStart(name, floor)

        ' The key is built like an ordinary board's but cached under RaftFoundationBoardType.
        ' TopLevel and BottomLevel go only to the constructor of a new symbol.
        Dim sy As XSymbleRaftFoundationBoard = TryCast(GetXSymble(ComponentNameType.RaftFoundationBoardType, floor, TextUtil.CreateBoardName(name, thick)), XSymbleRaftFoundationBoard)
        If sy Is Nothing Then
            sy = New XSymbleRaftFoundationBoard(CadObj, floor, name, thick, TopLevel, BottomLevel)
            CreateNewXSymbleEnd(sy, True)
            sy.StructureType = ComponentNameType.RaftFoundationBoardType
        End If

        Return sy
    End Function
#End Region

    ''' <summary>
    ''' 创建板筋XSymble
    ''' </summary>
    ''' <param name="floor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleBoardRebar(ByVal floor As Integer, ByVal name As String, ByVal bjType As String,
                                            ByVal bjBz As String, ByVal bjTCType As String) As XSymbleBoardRebar

        CreateNewXSymbleStart(name, floor)

        ' bjType selects both the cache type and the concrete class to build. The key is the name
        ' plus bjBz, so bjTCType, which only the kbmj and fj kinds use, does not distinguish
        ' symbols.
        If bjType = ComponentNameType.BoardmjType Then
            Dim sy As XDbSymble.XSymble = GetXSymble(bjType, floor, TextUtil.CreateBoardRebarName(name, bjBz))
            If sy IsNot Nothing Then
                ' CType throws InvalidCastException if the cached entry is not an
                ' XSymbleBoardRebar.
                Return CType(sy, XSymbleBoardRebar)
            Else
                sy = New XSymbleBoardMj(CadObj, floor, name, bjBz)
                CreateNewXSymbleEnd(sy, True)
                Return CType(sy, XSymbleBoardRebar)
            End If
        ElseIf bjType = ComponentNameType.BoarddjType Then
            Dim sy As XDbSymble.XSymble = GetXSymble(bjType, floor, TextUtil.CreateBoardRebarName(name, bjBz))
            If sy IsNot Nothing Then
                Return CType(sy, XSymbleBoardRebar)
            Else
                sy = New XSymbleBoardDj(CadObj, floor, name, bjBz)
                CreateNewXSymbleEnd(sy, True)
                Return CType(sy, XSymbleBoardRebar)
            End If
        ElseIf bjType = ComponentNameType.BoardkbmjType Then
            Dim sy As XDbSymble.XSymble = GetXSymble(bjType, floor, TextUtil.CreateBoardRebarName(name, bjBz))
            If sy IsNot Nothing Then
                Return CType(sy, XSymbleBoardRebar)
            Else
                ' bjTCType is used only here and for the fj kind below, and only when a new symbol
                ' is built.
                sy = New XSymbleBoardKbmj(CadObj, floor, name, bjBz, bjTCType)
                CreateNewXSymbleEnd(sy, True)
                Return CType(sy, XSymbleBoardRebar)
            End If

        ElseIf bjType = ComponentNameType.BoardbfjType Then
            Dim sy As XDbSymble.XSymble = GetXSymble(bjType, floor, TextUtil.CreateBoardRebarName(name, bjBz))
            If sy IsNot Nothing Then
                Return CType(sy, XSymbleBoardRebar)
            Else
                sy = New XSymbleBoardFj(CadObj, floor, name, bjBz, bjTCType)
                CreateNewXSymbleEnd(sy, True)
                Return CType(sy, XSymbleBoardRebar)
            End If
        Else
            ' An unrecognised bjType returns Nothing, but only after name and floor validation has
            ' passed.
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' 创建轴线
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateXSymbleAxis(ByVal name As String, ByVal endShow As EndShow) As XSymbleAxis

        ' The floor is fixed at 1, so the floor check passes. The key is the bare name under
        ' "MxCad_Symble_Axis", not a TextUtil composition, and endShow matters only when a new
        ' axis is built.
        CreateNewXSymbleStart(name, 1)
        Dim sy As XDbSymble.XSymble = GetXSymble("MxCad_Symble_Axis", 1, name)
        If sy IsNot Nothing Then
            Return CType(sy, XSymbleAxis)
        Else
            sy = New XSymbleAxis(CadObj, 1, name, endShow)
            CreateNewXSymbleEnd(sy, True)
            Return CType(sy, XSymbleAxis)
        End If

    End Function


    '''<summary>
    '''画自定义曲线
    '''</summary>
    '''<param name="spt"></param>
    '''<param name="ept"></param>
    '''<param name="bulge"></param>
    '''<param name="pColor"></param>
    Public Function DrawCustomCurve(ByVal spt As MxDrawPoint, ByVal ept As MxDrawPoint, ByVal bulge As Double, ByVal pColor As MxDrawXLib.MxDrawMcCmColor) As Long
        ' Reads the property named by GjGuidConfigReaderPool from the current space's block table
        ' record. The first object id in the returned resbuf is opened as the custom entity that
        ' gets configured.
        Dim bltr As MxDrawXLib.MxDrawBlockTableRecord = CType(CadObj.GetDatabase(), MxDrawXLib.MxDrawDatabase).CurrentSpace()
        Dim myRes As MxDrawXLib.MxDrawResbuf
        myRes = bltr.GetProp(GjGuidConfig.GjGuidConfigReaderPool) '读取扩展信息
        Dim gj As MxDrawCustomEntity
        gj = CadObj.ObjectIdToObject(myRes.AtObjectId(0)) '创建自定义实体
        ' Once the id has been read, the resbuf is emptied and its COM reference is released right
        ' away, instead of waiting for garbage collection.
        myRes.RemoveAll()
        Marshal.ReleaseComObject(myRes)

        ' BeginSetValue and EntSetValue bracket all the value changes, including colour and
        ' lineweight, which are set before the closing call.
        gj.BeginSetValue()
        gj.SetPoint("起点", spt)
        gj.SetPoint("终点", ept)
        gj.SetDouble("凸度", bulge)
        gj.SetLong("实体数", 2)
        gj.SetString("瘚컳얎婚몋", "(곏煇ꍋີ㢄挧?")


        gj.TrueColor = pColor
        gj.Lineweight = 30
        gj.EntSetValue()
        ' Returns the object id of the entity that was configured, not a new id.
        Return gj.ObjectID
    End Function

#Region "自定义属性编辑及获取"

    ''' <summary>
    ''' 得到所属类型的颜色-构件管理界面用
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="g"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColorByComponentType(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) As MxDrawXLib.MxDrawMcCmColor
        ' Color.FromArgb throws ArgumentException for a component outside 0 to 255; values inside
        ' that range pass through unchanged into the MxDraw colour.
        Dim co As System.Drawing.Color = System.Drawing.Color.FromArgb(r, g, b)
        Dim pColor As New MxDrawXLib.MxDrawMcCmColor
        pColor.SetRGB(co.R, co.G, co.B)
        Return pColor
    End Function

    ''' <summary>
    ''' 获取指定类型的标识
    ''' </summary>
    ''' <param name="cptType">要获取的标识全名</param>
    ''' <param name="floorId">要获取的标识楼层ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXSymbleOfType(ByVal cptType As String, ByVal floorId As Integer) As List(Of XDbSymble.XSymble)
        ' Always returns a new list, never Nothing; an unknown type gives an empty list.
        Dim list As New List(Of XDbSymble.XSymble)

        Dim ary As XSymbleArray = Nothing
        If mCacheCol.Contains(cptType) = False Then
            Return list
        End If

        ' For an Integer, floorId <> Nothing means floorId <> 0. With floor 0 the code looks for
        ' an array stored directly under the type key instead of a floor collection.
        If floorId <> Nothing Then
            Dim col2 As Collection = mCacheCol(cptType)
            If col2.Contains(floorId) Then
                ary = col2(floorId.ToString)
            End If
        Else
            Dim op1 As Object = mCacheCol(cptType)
            If TypeOf op1 Is XSymbleArray Then
                ary = mCacheCol(cptType)
            End If
        End If

        If ary Is Nothing Then
            Return list
        End If
        Dim i As Integer = 0
        ' A While loop is used because blank-named entries are removed from the cached array
        ' during the scan, and i advances only when an entry is kept. With [A, blank, B], i=0
        ' keeps A; at i=1 the blank entry is removed and B moves to index 1, so the next pass
        ' keeps B.
        While i < ary.Count
            Dim sy As XDbSymble.XSymble = ary.Item(i)
            If String.IsNullOrWhiteSpace(sy.Name) Then
                ' This changes the cache itself, so every call also prunes blank-named symbols
                ' from that floor.
                ary.RemoveAt(i)
                Continue While
            End If
            list.Add(ary.Item(i))

            i += 1
        End While

        Return list
    End Function

    ''' <summary>
    ''' Unlike the floor overload, this returns Nothing for an unknown type, and it does not prune
    ''' blank names.
    ''' </summary>
    Public Function GetXSymbleOfType(ByVal cptType As String) As List(Of XDbSymble.XSymble)
        Dim list As New List(Of XDbSymble.XSymble)

        If mCacheCol.Contains(cptType) = False Then
            Return Nothing
        End If
        Dim sy As XSymbleArray = Nothing

        Dim op1 As Object = mCacheCol(cptType)
        If TypeOf op1 Is Collection Then
            Dim col2 As Collection
            col2 = op1
            ' Floors come in Collection insertion order, and each floor's symbols come in array
            ' order.
            For Each ary As XSymbleArray In col2
                Dim i As Integer = 0
                For i = 0 To ary.Count - 1
                    list.Add(ary.Item(i))
                Next
            Next
        Else
            Dim op2 As Object = mCacheCol(cptType)
            If TypeOf op2 Is XSymbleArray Then
                sy = op2
                For i As Integer = 0 To sy.Count - 1
                    list.Add(sy.Item(i))
                Next
            End If

        End If

        Return list
    End Function

    ''' <summary>
    ''' 删除标识
    ''' </summary>
    ''' <param name="sy"></param>
    ''' <remarks></remarks>
    Public Sub DeleteByXSymble(ByVal sy As XDbSymble.XSymble, Optional ByVal noticeUI As Boolean = True)
        ' Collects the handles of the erased instances, which the XSymbleDelete event reports.
        Dim list As New List(Of String)
        CadObj.MakeCurrentOcx()
        ' The symbol leaves the cache first, keyed by its full name.
        DeleteXSmyble(sy.ComponentType, sy.FloorId, sy.FullName)
        ' Instances are found through XData under "MxCad_Symble" whose value is this symbol's
        ' handle. Each handle is recorded before its entity is erased.
        Dim insList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfXData("MxCad_Symble", sy.GetHandle(), "", "")
        If insList IsNot Nothing Then
            For Each ins As MxDrawEntity In insList
                list.Add(ins.handle)
                ins.Erase()
            Next
        End If

        ' The symbol entity itself is erased by Id after its instances, then the display is
        ' refreshed once.
        CadObj.Erase(sy.Id)
        CadObj.UpdateDisplay()

        ' The clear methods pass False, so deleting many symbols does not raise one event per
        ' symbol.
        If noticeUI Then
            RaiseXSymbleDelete(Me, New CxEvent.XSymbleDeleteEventArgs(list))
        End If

    End Sub

    ''' <summary>
    ''' 删除标识
    ''' </summary>
    ''' <param name="syList"></param>
    ''' <remarks></remarks>
    Public Sub DeleteByXSymble(ByVal syList As IEnumerable(Of XDbSymble.XSymble))
        Dim list As New List(Of String)
        CadObj.MakeCurrentOcx()

        ' Handles are joined with a full-width "＃" so one GetEntityOfXData call finds the
        ' instances of every symbol; three symbols give "h1＃h2＃h3".
        Dim inputStr As String = Nothing
        For Each sy As XDbSymble.XSymble In syList
            If inputStr Is Nothing Then
                inputStr = sy.GetHandle()
            Else
                inputStr = inputStr & "＃" & sy.GetHandle()
            End If
        Next
        ' An empty input returns early: nothing is erased and no event is raised.
        If inputStr Is Nothing Then
            Return
        End If

        Dim insList As List(Of MxDrawEntity) = MxGraphic.GraphicFilter.GetEntityOfXData("MxCad_Symble", inputStr, "", "")
        If insList IsNot Nothing Then
            For Each ins As MxDrawEntity In insList
                list.Add(ins.handle)
                ins.Erase()
            Next
        End If

        ' syList is enumerated a second time here, so it must be an enumerable that can be walked
        ' more than once.
        For Each sy As XDbSymble.XSymble In syList
            DeleteXSmyble(sy.ComponentType, sy.FloorId, sy.FullName)
            CadObj.Erase(sy.Id)
        Next


        CadObj.UpdateDisplay()
        ' The batch overload always raises the event once, even when no instance handles were
        ' collected.
        RaiseXSymbleDelete(Me, New CxEvent.XSymbleDeleteEventArgs(list))
    End Sub


    ''' <summary>
    '''根据内部存储句柄值获取标识
    ''' </summary>
    ''' <param name="handle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleToXSymble(ByVal handle As String) As XDbSymble.XSymble
        ' Resolves from the drawing, not from the cache; a handle that does not name a custom
        ' entity gives Nothing.
        Dim cusGj As MxDrawCustomEntity = TryCast(CadObj.HandleToObject(handle), MxDrawCustomEntity)
        If cusGj Is Nothing Then
            Return Nothing
        End If
        Return XElementCreate.CreateXSymbleByCustom(CadObj, cusGj)
    End Function

    ''' <summary>
    ''' 清空指定构件类型的所有标识及实体
    ''' </summary>
    ''' <param name="type">构件类型</param>
    ''' <remarks></remarks>
    Public Sub DeleteByComponentType(ByVal type As String, ByVal floor As Integer, Optional ByVal isDelRecoNew As Boolean = True)
        CadObj.MakeCurrentOcx()
        ' Every entity on this floor's instance layer is erased, whatever the isDelRecoNew
        ' setting.
        Dim layerStr As String = "MxCAD_Instance_" + floor.ToString + type
        Dim listIns As List(Of MxDrawXLib.MxDrawEntity) = MxGraphic.GraphicFilter.GetAllEntity1(layerStr)
        If listIns IsNot Nothing Then
            For Each ins As MxDrawEntity In listIns
                ins.Erase()
            Next
        End If
        ' GetXSymbleOfType returns a new list, so DeleteXSmyble removing entries from the cached
        ' array does not disturb this loop.
        Dim listSym As List(Of XDbSymble.XSymble) = GetXSymbleOfType(type, floor)
        If listSym IsNot Nothing Then
            For Each sy As XDbSymble.XSymble In listSym
                ' When isDelRecoNew is True every symbol is deleted; when it is False, only
                ' symbols whose IsRecoNew is True are deleted, and the others stay cached and
                ' drawn.
                If Not isDelRecoNew AndAlso Not sy.IsRecoNew Then
                    Continue For
                End If
                DeleteXSmyble(sy.ComponentType, floor, sy.FullName)
                CadObj.Erase(sy.Id)
            Next
        End If
        ' No XSymbleDelete event is raised here; only the display is refreshed.
        CadObj.UpdateDisplay()
    End Sub

#Region "标识复制"

    Public Function CopyByXSymble(ByVal sy As XDbSymble.XSymble, Optional ByVal noticeUI As Boolean = True, Optional ByVal newName As String = "") As XDbSymble.XSymble
        ' The source is resolved from the drawing by handle, so a symbol whose entity is gone, or
        ' is not a custom entity, gives Nothing.
        Dim gjOld As MxDrawCustomEntity = TryCast(CadObj.HandleToObject(sy.GetHandle()), MxDrawCustomEntity)
        If gjOld Is Nothing Then
            Return Nothing
        Else
            ' The entity is copied in the drawing, and the new wrapper is built from the copy.
            Dim gjNew As MxDrawCustomEntity = gjOld.Copy()
            Dim sy1 As XDbSymble.XSymble = XElementCreate.CreateXSymbleByCustom(CadObj, gjNew)
            If Not String.IsNullOrWhiteSpace(newName) Then
                sy1.Name = newName
            End If
            ' The copy goes straight into the cache, bypassing CreateNewXSymbleEnd, so no layer is
            ' created for it. The cache keys are type and floor, so the new name does not change
            ' where it is filed.
            Me.AddXSymble(sy1, noticeUI)

            Return sy1
        End If

    End Function

    '''<summary>
    '''根据外部存储名称获取板筋
    '''</summary>
    '''<param name="sy"></param>
    '''<param name="noticeUI"></param>
    '''<param name="newBjbz"></param>
    '''<returns></returns>
    Public Function CopyByXSymbleBoardRebar(ByVal sy As XDbSymble.XSymble, Optional ByVal noticeUI As Boolean = True, Optional ByVal newBjbz As String = "") As XDbSymble.XSymble

        Dim gjOld As MxDrawCustomEntity = TryCast(CadObj.HandleToObject(sy.GetHandle()), MxDrawCustomEntity)
        If gjOld Is Nothing Then
            Return Nothing
        Else
            Dim gjNew As MxDrawCustomEntity = gjOld.Copy()
            Dim sy1 As XDbSymble.XSymble = XElementCreate.CreateXSymbleByCustom(CadObj, gjNew)
            If Not String.IsNullOrWhiteSpace(newBjbz) Then
                ' CType throws InvalidCastException when the source symbol is not board rebar.
                CType(sy1, XSymbleBoardRebar).bjBz = newBjbz
            End If
            Me.AddXSymble(sy1, noticeUI)

            Return sy1
        End If
    End Function

    ''' <summary>
    ''' 复制到指定楼层
    ''' </summary>
    ''' <param name="sy">要复制的标识</param>
    ''' <param name="floor">指定要复制到的楼层</param>
    ''' <param name="noticeUI"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyByXSymble(ByVal sy As XDbSymble.XSymble, ByVal floor As Integer, Optional ByVal noticeUI As Boolean = True, Optional ByVal isDelIns As Boolean = True) As XDbSymble.XSymble
        ' A null source returns Nothing before any drawing access.
        If sy Is Nothing Then
            Return Nothing
        End If

        Dim gjOld As MxDrawCustomEntity = TryCast(CadObj.HandleToObject(sy.GetHandle()), MxDrawCustomEntity)
        If gjOld Is Nothing Then
            Return Nothing
        Else
            Dim gjNew As MxDrawCustomEntity = gjOld.Copy()
            Dim sy1 As XDbSymble.XSymble = XElementCreate.CreateXSymbleByCustom(CadObj, gjNew)
            ' With floor 0 the copy keeps the source's floor. Otherwise "所属楼层" is written on the
            ' copied entity and the wrapper's RecoverDefult is called.
            If floor <> Nothing Then
                gjNew.SetLong("所属楼层", floor)
                sy1.RecoverDefult()
            End If
            ' Looks on the target floor for a symbol of the same type and full name; with floor 0
            ' GetXSymble returns Nothing, so nothing is replaced.
            Dim syExist As XDbSymble.XSymble = GetXSymble(sy.ComponentType, floor, sy.FullName)
            If syExist IsNot Nothing AndAlso isDelIns Then
                ' The existing symbol's instances are read before it is deleted, then retargeted
                ' to the copy's handle, so they survive the deletion and point at the new symbol.
                Dim listIns As List(Of MxDrawEntity) = syExist.GetInstances
                DeleteXSmyble(syExist.ComponentType, floor, syExist.FullName)
                CadObj.Erase(syExist.Id)

                If listIns IsNot Nothing Then
                    For Each ins As MxDrawEntity In listIns
                        XComponentParam.SetBlockName(ins, sy1.GetHandle())
                    Next
                End If
            End If
            ' Registration goes through CreateNewXSymbleEnd, so the target layer is created if it
            ' is missing.
            CreateNewXSymbleEnd(sy1, noticeUI)

            Return sy1
        End If
    End Function

    ''' <summary>
    ''' 复制实例
    ''' </summary>
    ''' <param name="cus"></param>
    ''' <param name="floor"></param>
    ''' <param name="noticeUI"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyInstanceTo(ByVal cus As MxDrawCustomEntity, ByVal floor As Integer, Optional ByVal noticeUI As Boolean = True) As MxDrawCustomEntity
        ' The symbol is found through the instance's stored block name by way of m_DbM.MxDraw,
        ' then looked up on the target floor by type and full name.
        Dim sy As XDbSymble.XSymble = m_DbM.MxDraw.GetXSymbleByInsId(cus.ObjectID)
        Dim newSy As XDbSymble.XSymble = GetXSymble(sy.ComponentType, floor, sy.FullName)
        If newSy Is Nothing Then
            '新楼层还没有此标识，先复制一个标识过去
            newSy = CopyByXSymble(sy, floor, noticeUI, True)
        End If
        ' The component is copied, and its block name is set to the target symbol's handle, which
        ' links the copy to that symbol.
        Dim cusNew As MxDrawCustomEntity = XComponentParam.CopyComponent(cus)
        XComponentParam.SetBlockName(cusNew, newSy.GetHandle())

        ' With floor 0, GetXSymble above returns Nothing, so every call copies the symbol again,
        ' and the new instance keeps its original layer.
        If floor <> Nothing Then
            '将该标识目标图层设置为新的 图层，这是新算法
            Dim color As MxDrawXLib.MxDrawMcCmColor = m_DbM.SystemDb.GjColor.GetGjColorItemByType(sy.ComponentType).GetMxColor()
            Dim layerStr As String = "MxCAD_Instance_" + floor.ToString + sy.ComponentType
            RaldaZa.MxBase.Layer.LayerOperate.CreateLayer(CadObj, layerStr, color, False)
            cusNew.Layer = layerStr
            newSy.RecoverDefult() '将标识默认目标图层设置为当前新图层
        End If

        ' AssertWriteEnabled is the last step before the new entity is returned.
        cusNew.AssertWriteEnabled()

        Return cusNew
    End Function
#End Region

    ''' <summary>
    ''' Works the same way as HandleToXSymble; instance block names hold symbol handles, as
    ''' SetBlockName writes them in CopyByXSymble.
    ''' </summary>
    Public Function BlockNameToXSymble(ByVal handle As String) As XDbSymble.XSymble
        Dim cusGj As MxDrawCustomEntity = TryCast(CadObj.HandleToObject(handle), MxDrawCustomEntity)
        If cusGj Is Nothing Then
            Return Nothing
        End If
        Return XElementCreate.CreateXSymbleByCustom(CadObj, cusGj)
    End Function


    ''' <summary>
    ''' 根据实例ID获取标识
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXSymbleByInsId(ByVal id As Long) As XDbSymble.XSymble
        ' The instance's block name is the owning symbol's handle, so resolving it yields the
        ' symbol.
        Dim blockName As String = XComponentParam.GetBlockName(CadObj, id)
        Return BlockNameToXSymble(blockName)
    End Function

    ''' <summary>
    ''' 手动清空
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <param name="component"></param>
    ''' <remarks></remarks>
    Public Sub ClearNoUse(ByVal currFloor As Integer, ByVal component As String)

        ' The floor overload never returns Nothing, but the check is harmless.
        Dim list As List(Of XDbSymble.XSymble) = GetXSymbleOfType(component, currFloor)
        If list IsNot Nothing Then
            Dim i As Integer = 0
            ' A While loop is used because deleted symbols are also removed from this list; i
            ' advances only when a symbol still has instances.
            While i <= list.Count - 1
                Dim listIns As List(Of MxDrawEntity) = list(i).GetInstances()
                If listIns Is Nothing OrElse listIns.Count = 0 Then
                    ' Assigning ColumnRebar to itself runs the property setter on the column
                    ' before it is deleted.
                    If TypeOf list(i) Is XSymbleColunm Then
                        Dim c As XSymbleColunm = list(i)
                        c.ColumnRebar = c.ColumnRebar
                    End If
                    ' Deleted with noticeUI False, so no XSymbleDelete event is raised for unused
                    ' symbols.
                    Me.DeleteByXSymble(list(i), False)
                    list.Remove(list(i))
                Else
                    i += 1
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' 清空所有某种构件类型
    ''' </summary>
    ''' <param name="component"></param>
    ''' <remarks></remarks>
    Public Sub ClearAll(ByVal component As String)

        Dim list As New List(Of XDbSymble.XSymble)
        ' Gathers the component's symbols from every floor in FloorList; the floor overload
        ' returns a list each time, so AddRange always receives one.
        For Each fLevel As FloorLevel In m_DbM.FloorManager.FloorList
            list.AddRange(GetXSymbleOfType(component, fLevel.FloorId))
        Next
        If list IsNot Nothing Then
            For Each sy As XDbSymble.XSymble In list
                If TypeOf sy Is XSymbleColunm Then
                    Dim c As XSymbleColunm = sy
                    c.ColumnRebar = c.ColumnRebar
                End If
                ' Each symbol is deleted without an event, so the UI is not notified by this
                ' method.
                Me.DeleteByXSymble(sy, False)
            Next
        End If
    End Sub

    ''' <summary>
    '''清空批量
    ''' </summary>
    ''' <param name="listComponentType"></param>
    ''' <param name="listFloorId"></param>
    ''' <remarks></remarks>
    Public Sub ClearByComponentTypeAndFloorId(ByVal listComponentType As List(Of String), ByVal listFloorId As List(Of Integer))

        Dim list As New List(Of XDbSymble.XSymble)
        For Each componentType As String In listComponentType
            For Each floorId As Integer In listFloorId
                ' Gathers symbols for every combination of the given types and floors before
                ' deleting any of them.
                list.AddRange(GetXSymbleOfType(componentType, floorId))
            Next
        Next
        If list IsNot Nothing Then
            For Each sy As XDbSymble.XSymble In list
                If TypeOf sy Is XSymbleColunm Then
                    Dim c As XSymbleColunm = sy
                    c.ColumnRebar = c.ColumnRebar
                End If
                ' Deletion is silent here too, as in ClearAll.
                Me.DeleteByXSymble(sy, False)
            Next
        End If

    End Sub

    ''' <summary>
    ''' 获取树形构件的列表数据
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <param name="component"></param>
    ''' <param name="list"></param>
    ''' <remarks></remarks>
    Public Sub GetComponentTreeList(ByVal currFloor As Integer, ByVal component As String, ByRef list As List(Of GJListBdData.NewXSymbleOfType))
        '首层父节点 开始设置为-1
        Dim currParentID As Integer = 0 '获取当前父ID值，用于子节点的父ID赋值
        ' Each branch adds one root node with parent -1 and a fixed id, then its symbols become
        ' children of that id; an unrecognised component adds no root and, with an empty list, no
        ' children.
        Dim listGj As New List(Of XDbSymble.XSymble)
        If component = FenreNexCommon.ComponentNameType.DljcType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.DljcType, currFloor)
            currParentID = 0
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.DljcType, 3, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.JclType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.JclType, currFloor)
            currParentID = 1
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.JclType, 4, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.ColunmType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.ColunmType, currFloor)
            currParentID = 2
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.ColunmType, 5, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.BeamType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.BeamType, currFloor)
            currParentID = 3
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.BeamType, 6, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.CorewallType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.CorewallType, currFloor)
            currParentID = 4
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.CorewallType, 7, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.BrickwallType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.BrickwallType, currFloor)
            currParentID = 5
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.BrickwallType, 7, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.BoardType Then
            ' Boards get three roots, with ids 6, 8 and 9. Board symbols hang under 6, the mj, dj
            ' and kbmj rebar kinds under 8, and the bfj kind under 9. The method then returns
            ' early.
            list.Add(New GJListBdData.NewXSymbleOfType(6, -1, FenreNexCommon.ComponentNameType.BoardType, 8, Nothing))
            list.Add(New GJListBdData.NewXSymbleOfType(8, -1, "面筋", 8, Nothing)) '面筋(历史原因，写法如此：里的为主概念，外面的为从)
            list.Add(New GJListBdData.NewXSymbleOfType(9, -1, "底筋", 8, Nothing)) '底筋(历史原因，写法如此：里的为主概念，外面的为从)
            '筋作为父节点，它的子节点需要递归查看----另行处理
            GetComponent(FenreNexCommon.ComponentNameType.BoardType, currFloor, 6, list)
            GetComponent(FenreNexCommon.ComponentNameType.BoardmjType, currFloor, 8, list)
            GetComponent(FenreNexCommon.ComponentNameType.BoarddjType, currFloor, 8, list)
            GetComponent(FenreNexCommon.ComponentNameType.BoardkbmjType, currFloor, 8, list)
            GetComponent(FenreNexCommon.ComponentNameType.BoardbfjType, currFloor, 9, list)
            Return
        ElseIf component = FenreNexCommon.ComponentNameType.WallholeType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.WallholeType, currFloor)
            currParentID = 7
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, "墙洞", 9, Nothing))
        ElseIf component = FenreNexCommon.ComponentNameType.RaftFoundationBoardType Then
            listGj = GetXSymbleOfType(FenreNexCommon.ComponentNameType.RaftFoundationBoardType, currFloor)
            ' Raft boards use parent id 10.
            currParentID = 10 '设置父ID为10，以区分筏板
            list.Add(New GJListBdData.NewXSymbleOfType(currParentID, -1, FenreNexCommon.ComponentNameType.RaftFoundationBoardType, 10, Nothing))
        End If

        '找到子类 更符合需求

        Dim listNewGj As List(Of XDbSymble.XSymble) = Classification(listGj)
        ' Each child's id is the symbol object's GetHashCode and its parent is currParentID; the
        ' nodes are added in the order Classification returns.
        If listNewGj IsNot Nothing Then
            For Each pGj As XDbSymble.XSymble In listNewGj
                list.Add(New GJListBdData.NewXSymbleOfType(pGj.GetHashCode(), currParentID, pGj.FullName, 10, pGj))


            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds one node per symbol of the given type and floor under the parent id passed in; the
    ''' board branch uses it to fill several roots.
    ''' </summary>
    Private Sub GetComponent(ByVal componentStr As String, ByVal currFloor As Integer, ByVal currParentID As Integer, ByRef list As List(Of GJListBdData.NewXSymbleOfType))
        Dim listGj As List(Of XDbSymble.XSymble)
        listGj = GetXSymbleOfType(componentStr, currFloor)
        Dim listNewGj As List(Of XDbSymble.XSymble) = Classification(listGj)
        If listNewGj IsNot Nothing Then
            For Each pGj As XDbSymble.XSymble In listNewGj
                list.Add(New GJListBdData.NewXSymbleOfType(pGj.GetHashCode(), currParentID, pGj.FullName, 10, pGj))


            Next
        End If


    End Sub

    ''' <summary>
    ''' 获取一个新的独立基础名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewDljcName(ByVal currFloor As Integer) As String
        ' Name helpers share one scheme. An empty floor gives the prefix plus "1"; otherwise the
        ' result is the prefix plus one more than the largest number found among names that are
        ' made of a single pattern match.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.DljcType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrDljc_DljcType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            ' A candidate must contain the prefix, and removing every occurrence of its first
            ' LevelName.ChineseDou match must leave nothing, so names with extra text do not
            ' count.
            If syGj.Name.Contains(StrConst.StrDljc_DljcType) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.ChineseDou).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        ' num starts at 1 and becomes one more than the largest LevelName.Integer match among the
        ' candidates, so candidate numbers 3 and 7 give 8.
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        ' Both branches produce the prefix followed by num; when no candidate raised num, the
        ' result is the prefix plus "1".
        If num > 1 Then
            Return StrConst.StrDljc_DljcType + num.ToString
        Else
            Return StrConst.StrDljc_DljcType + 1.ToString
        End If

    End Function

    ''' <summary>
    ''' 获取一个新的基础梁名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewJCLName(ByVal currFloor As Integer) As String
        ' Same scheme for foundation beams, with StrConst.StrNumAddNext as the whole-name pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.JclType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrJCL_JclType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrJCL_JclType) Then
                ' The name must be exactly one StrNumAddNext match after the prefix check;
                ' otherwise it does not affect the number.
                Dim strCH As String = Regex.Match(syGj.Name, StrConst.StrNumAddNext).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next

        ' For example, with candidates numbered 2 and 5, num becomes 6.
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrJCL_JclType + num.ToString
        Else
            Return StrConst.StrJCL_JclType + 1.ToString
        End If
    End Function


    ''' <summary>
    ''' 获取一个新的柱名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewPoleName(ByVal currFloor As Integer) As String
        ' Same scheme for columns, with LevelName.IntegerOrZj as the whole-name pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.ColunmType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrPOL_ColunmType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrPOL_ColunmType) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        ' The number comes from the LevelName.Integer match, not from the whole-name pattern used
        ' for filtering.
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            ' The prefix and number are joined with &, which yields the same text as the + used in
            ' the early return.
            Return StrConst.StrPOL_ColunmType & num.ToString
        Else
            Return StrConst.StrPOL_ColunmType & 1.ToString
        End If

    End Function


    ''' <summary>
    ''' 获取一个新的梁名
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBeamName(ByVal currFloor As Integer) As String

        ' Same scheme for beams, with LevelName.ChineseBeam as the whole-name pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BeamType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBEAM_Beam + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBEAM_Beam) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.ChineseBeam).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        ' A candidate whose Integer match is empty leaves num unchanged.
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBEAM_Beam & num.ToString
        Else
            Return StrConst.StrBEAM_Beam & 1.ToString
        End If

    End Function


    ''' <summary>
    ''' 获取一个新的砖墙名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBrickWallName(ByVal currFloor As Integer) As String

        ' Brick walls use ComponentNameType.BrickwallType itself as the name prefix, not a
        ' StrConst value.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BrickwallType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer


        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return ComponentNameType.BrickwallType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(ComponentNameType.BrickwallType) Then
                ' Whole-name filtering uses LevelName.IntegerOrZj, as for columns.
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return ComponentNameType.BrickwallType & num.ToString
        Else
            Return ComponentNameType.BrickwallType & 1.ToString
        End If
    End Function

    ''' <summary>
    ''' 获取一个新的核心筒墙名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewCoreWallName(ByVal currFloor As Integer) As String
        ' Same scheme for core walls, with the StrHXTQ_CoreWallType prefix.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.CorewallType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrHXTQ_CoreWallType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrHXTQ_CoreWallType) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        ' For example, with candidates numbered 1 and 4, the next core wall number is 5.
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrHXTQ_CoreWallType & num.ToString
        Else
            Return StrConst.StrHXTQ_CoreWallType & 1.ToString
        End If

    End Function

    ''' <summary>
    ''' 获取新的板名称
    ''' </summary>
    ''' <param name="currFloor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBoadName(ByVal currFloor As Integer) As String
        ' Same scheme for boards, with LevelName.ChineseBoard as the whole-name pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BoardType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBOARD_BoardType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBOARD_BoardType) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.ChineseBoard).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBOARD_BoardType & num.ToString
        Else
            Return StrConst.StrBOARD_BoardType & 1.ToString
        End If
    End Function

#Region "获取新的筏板名称"
    ''' <summary>
    ''' Raft boards reuse the board pattern but their own prefix and cache type, so their numbering
    ''' is independent of ordinary boards.
    ''' </summary>
    Public Function GetNewRFBoadName(ByVal currFloor As Integer) As String
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.RaftFoundationBoardType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrRFBOARD_BoardType + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrRFBOARD_BoardType) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.ChineseBoard).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrRFBOARD_BoardType & num.ToString
        Else
            Return StrConst.StrRFBOARD_BoardType & 1.ToString
        End If
    End Function
#End Region
    ''' <summary>
    ''' 获取一个新的面筋名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBoadRebarMJName(ByVal currFloor As Integer) As String
        ' Same scheme for top rebar, with the StrBOARD_Rebar prefix and the IntegerOrZj pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BoardmjType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBOARD_Rebar + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBOARD_Rebar) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value

                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBOARD_Rebar & num.ToString
        Else
            Return StrConst.StrBOARD_Rebar & 1.ToString
        End If
    End Function


    ''' <summary>
    ''' 获取一个新的底筋名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBoadRebarDJName(ByVal currFloor As Integer) As String
        ' Same scheme for bottom rebar, with its own prefix, so its numbering does not depend on
        ' top rebar.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BoarddjType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBOARDDJ_Rebar + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBOARDDJ_Rebar) Then
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value

                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBOARDDJ_Rebar & num.ToString
        Else
            Return StrConst.StrBOARDDJ_Rebar & 1.ToString
        End If

    End Function


    ''' <summary>
    ''' 获取一个新的扣板面筋名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBoadRebarKBMJName(ByVal currFloor As Integer) As String
        ' Same scheme for kbmj rebar, with StrConst.StrChineseDou8 as the whole-name pattern.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BoardkbmjType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBOARDKBMJ_Rebar + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBOARDKBMJ_Rebar) Then
                Dim strCH As String = Regex.Match(syGj.Name, StrConst.StrChineseDou8).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBOARDKBMJ_Rebar & num.ToString
        Else
            Return StrConst.StrBOARDKBMJ_Rebar & 1.ToString
        End If
    End Function

    ''' <summary>
    ''' 获取一个新的附加筋名称
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewBoadRebarBFJName(ByVal currFloor As Integer) As String
        ' Same scheme for additional rebar, with the StrBOARD_FJRebar prefix.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.BoardbfjType, currFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.StrBOARD_FJRebar + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.StrBOARD_FJRebar) Then

                Dim strCH As String = Regex.Match(syGj.Name, LevelName.IntegerOrZj).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.StrBOARD_FJRebar & num.ToString
        Else
            Return StrConst.StrBOARD_FJRebar & 1.ToString
        End If
    End Function

    '''<summary>
    '''获取新的门名称
    '''</summary>
    '''<returns></returns>
    Public Function GetNewMName() As String

        ' Door names use the project's active floor rather than a parameter, and they scan the
        ' whole wall-hole cache, including windows.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.WallholeType, m_DbM.ProjectDb.ActivityFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer
        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.RoomStr + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.RoomStr) Then

                ' The whole-name pattern here is StrConst.RoomOrZj.
                Dim strCH As String = Regex.Match(syGj.Name, StrConst.RoomOrZj).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.RoomStr & num.ToString
        Else
            Return StrConst.RoomStr & 1.ToString
        End If
    End Function

    '''<summary>
    '''获取一个新的C名称
    '''</summary>
    '''<returns></returns>
    Public Function GetNewCName() As String

        ' Also reads the active floor's wall-hole symbols; the whole-name pattern is
        ' StrConst.ChineseFloor.
        Dim listGj As List(Of XDbSymble.XSymble) = GetXSymbleOfType(ComponentNameType.WallholeType, m_DbM.ProjectDb.ActivityFloor)
        Dim listName As New List(Of XDbSymble.XSymble)
        Dim num As Integer

        If listGj Is Nothing OrElse listGj.Count = 0 Then
            Return StrConst.CRoomStr + 1.ToString
        End If
        For Each syGj As XDbSymble.XSymble In listGj
            If syGj.Name.Contains(StrConst.CRoomStr) Then

                Dim strCH As String = Regex.Match(syGj.Name, StrConst.ChineseFloor).Value
                If strCH <> "" Then
                    Dim strOther As String = syGj.Name.Replace(strCH, "")
                    If strOther = "" Then
                        listName.Add(syGj)
                    End If
                End If

            End If
        Next
        num = 1
        If listName.Count > 0 Then
            For Each syGj As XDbSymble.XSymble In listName
                Dim strCH As String = Regex.Match(syGj.Name, LevelName.Integer).Value
                If strCH IsNot Nothing AndAlso strCH <> "" Then
                    Dim chnum As Integer = CInt(strCH) + 1
                    If chnum > num Then
                        num = chnum
                    End If
                End If
            Next
        End If
        If num > 1 Then
            Return StrConst.CRoomStr & num.ToString
        Else
            Return StrConst.CRoomStr & 1.ToString
        End If

    End Function
#End Region

#Region "自定义函数"
    ''' <summary>
    ''' 获取一个分类中的空间位置分类
    ''' </summary>
    ''' <param name="lisGj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Classification(ByVal lisGj As List(Of XDbSymble.XSymble)) As List(Of XDbSymble.XSymble)
        ' A null list gives Nothing; otherwise the list goes to SortObject with the property name
        ' "Name", and the result is flat, not grouped.
        If lisGj Is Nothing Then
            Return Nothing
        End If
        '返回平铺的一个list

        Return FenreNexCommon.Sort.SortObjClass.SortObject(lisGj, "Name")

    End Function

    '''<summary>
    ''''返回按类型排序的多个数组
    '''</summary>
    '''<param name="listGj"></param>
    '''<param name="listAllGj"></param>
    '''<remarks></remarks>
    Private Sub Classification(ByVal listGj As List(Of XsymbleData), ByRef listAllGj As List(Of List(Of XsymbleData)))
        ' A one-item list becomes its own group, which ends the recursion. An empty list yields no
        ' groups, because ClassGroup returns an empty grouping.
        If listGj.Count = 1 Then

            listAllGj.Add(listGj)
            Return
        End If
        '调用排序的方法
        Dim listNoNameGj As New List(Of XsymbleData)
        ' ClassGroup cuts one feature off each name, so every recursion level groups on the next
        ' part of the name.
        Dim listNewGj As List(Of List(Of XsymbleData)) = ClassGroup(listGj, listNoNameGj)
        If listNoNameGj IsNot Nothing AndAlso listNoNameGj.Count > 0 Then

            ' Items whose names are used up are emitted as one group ahead of their sorted
            ' subgroups. For example, two items both named "12" become a single no-name group one
            ' level down, and the recursion stops there.
            listAllGj.Add(listNoNameGj)

        End If
        If listNewGj IsNot Nothing AndAlso listNewGj.Count > 0 Then
            For Each pListGj As List(Of XsymbleData) In listNewGj

                ' Each subgroup recurses. For example, "A1" and "A2" share the group "A", and one
                ' level down, if LevelName.Integer matches "1" and "2", they split into two
                ' single-item groups.
                Classification(pListGj, listAllGj)

            Next

        End If

    End Sub

    ''' <summary>
    ''' 先分类，并列出无名称的	
    ''' </summary>
    ''' <param name="listGj"></param>
    ''' <param name="listNoNamegj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClassGroup(ByVal listGj As List(Of XsymbleData), ByRef listNoNamegj As List(Of XsymbleData)) As List(Of List(Of XsymbleData))

        ' A null input gives Nothing. listNoNamegj must already be a list, because items are added
        ' to it directly.
        If listGj IsNot Nothing Then
            Dim listNewData As New List(Of List(Of XsymbleData))

            For Each gjData As XsymbleData In listGj
                If gjData IsNot Nothing Then
                    '得到对象的特征名称
                    GetMatchStr(gjData)
                    '如果是无名称时，则加入到无名称的队列
                    If gjData.temStr = "" Then
                        ' Items with an empty feature go to the no-name list and join no group.
                        listNoNamegj.Add(gjData)
                        Continue For
                    End If
                    Dim isListExist As Boolean = False
                    ' A linear search compares each item with the first element of every existing
                    ' group, so groups appear in first-seen order until the sort below.
                    For Each pListGj As List(Of XsymbleData) In listNewData
                        If pListGj(0).temStr = gjData.temStr Then
                            pListGj.Add(gjData)
                            isListExist = True
                            Exit For
                        End If
                    Next
                    '如果不存在该分类，则新增一个分类
                    If Not isListExist Then

                        Dim pListGj As New List(Of XsymbleData)
                        pListGj.Add(gjData)
                        listNewData.Add(pListGj)

                    End If

                End If

            Next

            ' Sorting with SortGroup happens only when there are at least two groups.
            If listNewData.Count > 1 Then
                Dim s As New SortGroup
                listNewData.Sort(s)
            End If

            Return listNewData
        Else
            Return Nothing
        End If
       

    End Function

    ''' <summary>
    ''' Cuts the next feature off strName and stores it in temStr. A leading digit takes a
    ''' LevelName.Integer match as the feature; any other first character takes just that character.
    ''' </summary>
    Private Sub GetMatchStr(ByVal gj As XsymbleData)

        '判断如果名称为空时，做此特殊处理，直接跳出
        If gj.strName = "" Then
            ' An empty name gives an empty feature. A Nothing strName is treated as empty too,
            ' because VB's = compares Nothing equal to "".
            gj.temStr = ""
            Exit Sub
        End If

        Dim cha As Char = gj.strName.First
        ' IsNumeric on the first character decides which kind of feature is cut.
        If IsNumeric(gj.strName.First) Then
            '判断名称以数字开头的情况

            Dim strCH As String = System.Text.RegularExpressions.Regex.Match(gj.strName, LevelName.Integer).Value
            '获取特征名称，并将特征名称从原名称中移除
            gj.temStr = strCH

            ' Regex.Match returns the first match anywhere in the name, and that many characters
            ' are removed from the front. If nothing matches, the length is 0, Mid returns the
            ' whole name, and the empty temStr sends the item to the no-name list.
            Dim count As Integer = strCH.Length

            ' Mid is 1-based, so count + 1 is the first character after the feature: "12AB" with
            ' the match "12" leaves "AB".
            gj.strName = Mid(gj.strName, count + 1)


        Else
            ' A non-digit start takes one character as the feature: "A12" gives temStr "A" and
            ' leaves "12" for the next level.
            gj.temStr = gj.strName.First
            gj.strName = Mid(gj.strName, 2)

        End If

    End Sub
#End Region


End Class
