' Drives a toolbar for stepping through a list of model-check results in the drawing, and parses
' beam and opening labels into sizes. ErrorUpdataTool keeps a current index into listData, where
' -1 means "all items". Prev/Next move that index, relabel the bar, select the entity and zoom to
' it. Select All and Refresh select and zoom to every entity, and the tag button marks the current
' item or all items. ErrorUpdataToolNoError holds one shared instance that Start fills and Close
' hides. ComponentStrUtil pulls span, name and section size out of label text.
Imports DorroVio
Imports CxFmFunctionLibrary.ComponentInfo
Imports RenraRio.XDbSymble
Imports RenraRio
Imports RenraRio.CxEvent
Imports BelneVia.Geometry
Imports RenraRio.XDbInstance
Imports BelneVia
Imports BelneVia.Command

Namespace CxFmLib
Public Class ErrorUpdataTool

    Public BarLableDisplayName As DevExpress.XtraBars.BarStaticItem
    Public BarLableDisplayCount As DevExpress.XtraBars.BarStaticItem
    Public BarBtnSelectAll As DevExpress.XtraBars.BarButtonItem
    Public BarBtnPrev As DevExpress.XtraBars.BarButtonItem
    Public BarBtnNext As DevExpress.XtraBars.BarButtonItem
    Public BarBtnTagged As DevExpress.XtraBars.BarButtonItem
    Public ToolBar As DevExpress.XtraBars.Bar
    Protected ParentCmd As IExcuteCommand
    Public Property listData As List(Of NewModelCheckData.Data)
    ''' <summary>
    ''' Current position in listData; -1 means no single item is chosen, and TaggedAsUse then acts
    ''' on the whole list.
    ''' </summary>
    Protected CurrceIndex As Integer = -1
    ''' <summary>
    ''' Judged only from the first item, so the whole list is treated as text or as instances by
    ''' that one entry; listData must hold at least one item.
    ''' </summary>
    Protected ReadOnly Property IsInstance As Boolean
        Get
            Return Not (TypeOf (listData(0).pEnt) Is MxDrawXLib.MxDrawText)
        End Get
    End Property
    ''' <summary>
    ''' Moves back one item; Prev is disabled on reaching index 0, and Next is always re-enabled
    ''' because a later item now exists.
    ''' </summary>
    Public Overridable Sub PrevData(ByVal sender As Object, ByVal e As EventArgs)
        Me.CurrceIndex -= 1
        If (Me.CurrceIndex = 0) Then
            Me.BarBtnPrev.Enabled = False
        End If
        Me.BarBtnNext.Enabled = True
        Me.UpadaUI()
        SelectOne()
    End Sub
    ''' <summary>
    ''' Moves forward one item, starting from -1 so the first press lands on index 0. For three
    ''' items: 0 keeps Prev disabled, 1 enables it, and 2 disables Next.
    ''' </summary>
    Public Overridable Sub NextData(ByVal sender As Object, ByVal e As EventArgs)
        Me.CurrceIndex += 1
        If (Me.CurrceIndex = Me.listData.Count - 1) Then
            Me.BarBtnNext.Enabled = False
        End If
        If (Me.listData.Count <> 1) Then
            If (Me.CurrceIndex <> 0) Then
                Me.BarBtnPrev.Enabled = True
            End If
        End If
        Me.UpadaUI()
        SelectOne()
    End Sub
    ''' <summary>
    ''' Shows the current item's attributes when an attribute object can be built, replaces the
    ''' selection with that one entity, then zooms to its bounding box after ScaleBoudingBox with
    ''' factor 2000.
    ''' </summary>
    Private Sub SelectOne()
        If CurrceIndex >= 0 AndAlso CurrceIndex < listData.Count Then
            Dim d = listData(CurrceIndex)
            Dim attrEnt = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, d.pEnt)
            If attrEnt IsNot Nothing Then
                LookUpAttr.Start(Me.ParentCmd, attrEnt)
            End If
            m_DbM.ClearAllSelect()
            m_DbM.AddCurrentSelect(d.pEnt.ObjectID)
            Dim pts = d.pEnt.GetBoundingBox2
            Dim pt1 = pts.Item(0)
            Dim pt2 = pts.Item(1)
            RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(pt1, pt2, 2000)
            m_DbM.CptCadObj.ZoomWindow(pt1.x, pt1.y, pt2.x, pt2.y)
        End If
    End Sub
    ''' <summary>
    ''' Refresh runs again after the reset, clearing the selection and reselecting all items (or
    ''' stepping to the only item), so the final bar state comes from Refresh.
    ''' </summary>
    Public Overridable Sub SelectAll(ByVal sender As Object, ByVal e As EventArgs)
        m_DbM.ClearAllSelect()
        SelectAllEntity()
        CurrceIndex = -1
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Gathers IDs, entities and attribute objects for every item in one pass. It then selects them
    ''' all at once and zooms to the combined bounding box, scaled the same way as a single item.
    ''' </summary>
    Private Sub SelectAllEntity()
        Dim allEnt As New List(Of Long)
        Dim allEntPtr As New List(Of MxDrawXLib.MxDrawEntity)
        Dim allAttrEnt As New List(Of RenraRio.XDbInstance.XInstance)
        For Each item In listData
            Dim pEnt = item.pEnt
            allEnt.Add(pEnt.ObjectID)
            allEntPtr.Add(pEnt)
            Dim attrEnt = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, item.pEnt)
            If attrEnt IsNot Nothing Then
                allAttrEnt.Add(attrEnt)
            End If
        Next
        ' The attribute view starts whenever the list is non-empty, even if no item yielded an
        ' attribute object.
        If listData.Count <> 0 Then
            LookUpAttr.Start(Me.ParentCmd, allAttrEnt.ToArray)
        End If

        m_DbM.AddCurrentSelect(allEnt)
        If allEntPtr.Count <> 0 Then
            Dim pts = BelneVia.Geometry.FMMath.GetMaxBoundingBox(allEntPtr)
            Dim pt1 = pts.Item(0)
            Dim pt2 = pts.Item(1)
            RaldaZa.MxBase.MxMath.GeometryMath.ScaleBoudingBox(pt1, pt2, 2000)
            m_DbM.CptCadObj.ZoomWindow(pt1.x, pt1.y, pt2.x, pt2.y)
        End If
    End Sub

    ''' <summary>
    ''' Tags the current item, or every item when the index is -1.
    ''' </summary>
    Public Overridable Sub TaggedAsUse(ByVal sender As Object, ByVal e As EventArgs)
        Dim isUpdata As Boolean = False
        Dim entList As New List(Of MxDrawXLib.MxDrawEntity)
        If CurrceIndex <> -1 Then
            entList.Add(listData(CurrceIndex).pEnt)
        Else
            For Each item In listData
                entList.Add(item.pEnt)
            Next
        End If
        ' Instance entities get xdata under SECURITY_CODE (index 0, value 1), turn yellow and have
        ' their recorded errors cleared.
        If Me.IsInstance Then
            For Each ent In entList
                ent.SetxDataLong(SECURITY_CODE, 0, 1)
                ent.TrueColor = ColorClass.GetMxColorByColor(Color.Yellow)
                If RenraRio.DB.CptErrorTypeUtil.HasError(ent) Then
                    RenraRio.DB.CptErrorTypeUtil.ClearAllError(ent)
                    isUpdata = True
                End If
            Next
        Else
            ' Text entities are tagged as Suspect, and listeners get an UpdataErrorEnd with
            ' IsTextError set once the list has at least one entity.
            For Each ent In entList
                GraphicFilterTagged.SetTagged(ent, "<tagged-code>", ETaggedType.Suspect)
                isUpdata = True
            Next
            If isUpdata Then
                Dim updataArgs As New UpdataErrorEndArgs(Nothing)
                updataArgs.IsTextError = True
                m_DbM.RaiseUpdataErrorEnd(Me, updataArgs)
            End If
        End If
        ' Repaints so the colour and tag changes show at once.
        m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Shows "item i+1 of N" and the component name for the current index. The name comes from the
    ''' drawing's component parameters and falls back to the item's FullName when that lookup is
    ''' empty; an index outside the list only shows a message box.
    ''' </summary>
    Protected Overridable Sub UpadaUI()
        If CurrceIndex >= 0 AndAlso CurrceIndex < listData.Count Then
            SetBarLableDisplayCount()
            Dim CompName = RenraRio.XComponentParam.GetComponentFullName(m_DbM.CptCadObj, listData(CurrceIndex).pEnt.ObjectID)
            If CompName = "" Then
                CompName = listData(CurrceIndex).FullName
            End If
            SetDisplayName(CompName)
        Else
            MsgBox("CurrceIndex越界")
        End If
    End Sub
    Protected Sub SetDisplayName(ByVal name As String)
        Me.BarLableDisplayName.Caption = name
    End Sub


    ''' <summary>
    ''' With index -1 the caption shows only the total ("共5条"); with index 2 of 5 it reads
    ''' "第3条，共5条".
    ''' </summary>
    Protected Sub SetBarLableDisplayCount()
        If Me.CurrceIndex = -1 Then
            Me.BarLableDisplayCount.Caption = "共" & Me.listData.Count & "条"
        Else
            Me.BarLableDisplayCount.Caption = "第" & (Me.CurrceIndex + 1) & "条，共" & Me.listData.Count & "条"
        End If
    End Sub

    ''' <summary>
    ''' Wires the four buttons to their handlers; the bar items must be assigned first, and each
    ''' call adds another set of handlers.
    ''' </summary>
    Public Sub InitEvent()
        AddHandler Me.BarBtnNext.ItemClick, AddressOf NextData
        AddHandler Me.BarBtnPrev.ItemClick, AddressOf PrevData
        AddHandler Me.BarBtnTagged.ItemClick, AddressOf TaggedAsUse
        AddHandler Me.BarBtnSelectAll.ItemClick, AddressOf SelectAll
    End Sub

    ''' <summary>
    ''' Resets to the "all items" state: Prev off, Next on, and the name and tag caption taken from
    ''' the first item. A one-item list steps straight to index 0, where NextData disables Next;
    ''' longer lists select and zoom to everything.
    ''' </summary>
    Public Overridable Sub Refresh()
        CurrceIndex = -1
        m_DbM.ClearAllSelect()

        Me.BarBtnNext.Enabled = True
        Me.BarBtnPrev.Enabled = False
        SetBarLableDisplayCount()
        Me.BarLableDisplayName.Caption = listData(0).FullName
        If Not IsInstance Then
            BarBtnTagged.Caption = "标记为【怀疑】"
        Else
            BarBtnTagged.Caption = "标记为非错误"
        End If
        If listData.Count = 1 Then
            NextData(Nothing, Nothing)
        Else
            Call SelectAllEntity()
        End If
    End Sub

End Class

''' <summary>
''' Variant of the tool whose tag button is shown only for the NoDrawing error type.
''' </summary>
Public Class ErrorUpdataToolNoError
    Inherits ErrorUpdataTool
    Private ErrorType As String
    ''' <summary>
    ''' Single shared instance used by the static Start and Close; Create must run before either,
    ''' and each Create replaces it.
    ''' </summary>
    Private Shared mErrorUpdataToolNoError As ErrorUpdataToolNoError
    Public Shared Function Create() As ErrorUpdataToolNoError
        mErrorUpdataToolNoError = New ErrorUpdataToolNoError()
        Return mErrorUpdataToolNoError
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The base refresh runs first, then the tag button's visibility is set from ErrorType.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        If ErrorType = CxFmFunctionLibraryNet.CheckModelConfig.NoDrawing Then
            BarBtnTagged.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            BarBtnTagged.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If

    End Sub
    ''' <summary>
    ''' Returns early at index -1, so the "all items" state never reaches the base out-of-range
    ''' message.
    ''' </summary>
    Protected Overrides Sub UpadaUI()
        If CurrceIndex < 0 Then
            Exit Sub
        End If
        MyBase.UpadaUI()
        If ErrorType = CxFmFunctionLibraryNet.CheckModelConfig.NoDrawing Then
            BarBtnTagged.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            BarBtnTagged.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If
    End Sub

    ''' <summary>
    ''' ErrorType is stored before Refresh because the overridden Refresh reads it to decide the tag
    ''' button's visibility.
    ''' </summary>
    Public Shared Sub Start(ByVal parentCmd As IExcuteCommand, ByVal pErrorType As String, ByVal list As List(Of NewModelCheckData.Data))
        mErrorUpdataToolNoError.ParentCmd = parentCmd
        mErrorUpdataToolNoError.ToolBar.Visible = True
        mErrorUpdataToolNoError.listData = list
        mErrorUpdataToolNoError.ErrorType = pErrorType
        mErrorUpdataToolNoError.Refresh()
    End Sub


    ''' <summary>
    ''' Hides the bar and clears the drawing selection; listData and the index stay as they were.
    ''' </summary>
    Public Shared Sub Close()
        mErrorUpdataToolNoError.ToolBar.Visible = False
        m_DbM.ClearAllSelect()
    End Sub

End Class

'***************************************************************************************************
'* 记录组件相关数据结构
'***************************************************************************************************
Public Class ComponentBase
    Inherits ApiObject
    ''' <summary>
    ''' Error kinds recorded for this component, without duplicates.
    ''' </summary>
    Public Property Err As ErrorClass = New ErrorClass()

    ''' <summary>
    ''' Skips a key that is already present; ErrorClass.Add performs the same check.
    ''' </summary>
    Public Sub AddError(ByVal key As RenraRio.DB.CptErrorType)
        If Err.ContainsKey(key) Then
            Return
        Else
            Err.Add(key)
        End If
    End Sub
End Class

''' <summary>
''' Ordered set of error kinds: Add ignores duplicates, and GetErrors returns the internal list
''' itself, so changes made through it affect this object.
''' </summary>
Public Class ErrorClass
    Private mList As List(Of RenraRio.DB.CptErrorType) = New List(Of RenraRio.DB.CptErrorType)()
    '属性定义
    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    Public Function GetErrors() As List(Of RenraRio.DB.CptErrorType)
        Return mList
    End Function

    Public Function ContainsKey(ByVal k As RenraRio.DB.CptErrorType) As Boolean
        Return mList.Contains(k)
    End Function

    Public Sub Add(ByVal key As RenraRio.DB.CptErrorType)
        If mList.Contains(key) Then
            Return
        End If
        mList.Add(key)
    End Sub

    Public Sub Clear()
        mList.Clear()
    End Sub

    ''' <summary>
    ''' True exactly when no error kind has been added.
    ''' </summary>
    Public ReadOnly Property IsNothing As Boolean
        Get
            If mList.Count = 0 Then Return True
            Return False
        End Get
    End Property
End Class

Public Class ComponentStrUtil

    '识别跨数和截面尺寸，如：KL7(10A)、L7(10A)400*800、KL(0)250*600
    Public Shared Function RecoSpanAndSize(ByVal value As String, ByRef beamDim As BeamInfo.BeamDim) As Boolean
        value = value.Trim
        ' A bare KL or NiuJiao name carries no span or size, so it is rejected.
        If value = ComponentInfo.ECompName.KL.ToString OrElse value = ComponentInfo.ECompName.NiuJiao.ToString Then
            Return False
        End If
        ' 去掉标高段
        Dim biaoGao = System.Text.RegularExpressions.Regex.Match(value, BelneVia.FMPattern.Regex_PatternBiaoGao).Value
        ' The elevation match is removed together with its surrounding square brackets.
        If biaoGao <> "" Then
            value = value.Replace("[" & biaoGao & "]", "")
        End If

        ' 替换名称部分、截面部分中存在特殊字符的
        value = BelneVia.RegexClass.Replace(value, {"~", "～"}, {"[", "]"})

        ' 去掉超长配筋段
        If System.Text.RegularExpressions.Regex.IsMatch(value, BelneVia.FMPattern.Regex_ChaoAndOther) Then
            ' Cuts the text at the first occurrence of the match's first character, which drops
            ' that segment and everything after it.
            Dim str As Char = CChar(System.Text.RegularExpressions.Regex.Match(value, BelneVia.FMPattern.Regex_ChaoAndOther).Value)
            Dim pos As Integer = value.IndexOf(str)
            value = value.Substring(0, pos)
        End If

        Dim reg As New BelneVia.RegexClass
        ' 匹配 (1)[3 or 4]300x700

        If reg.Regex1.IsMatch(value) Then
            ' 提取括号内容
            If Not reg.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If
            ' The name is the text before the first half-width "(" or, failing that, full-width
            ' "（"; a label with neither is rejected.
            Dim qzmcIndex = value.IndexOf("(")
            If qzmcIndex = -1 Then
                qzmcIndex = value.IndexOf("（")
            End If
            If qzmcIndex = -1 Then Return False
            Dim qzName As String = value.Substring(0, qzmcIndex).Trim
            beamDim.Name = qzName
            Dim sizeStr As String = reg.GetSizeStr(value)
            Dim w As Double, h As Double
            ' Width and height are set only when the size splits into two numbers, and CInt rounds
            ' them to integers.
            If BelneVia.RegexClass.SplitSizeStr(sizeStr, w, h) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(w)
                beamDim.Height = CInt(h)
            End If

        ElseIf reg.Regex2.IsMatch(value) Then
            ' 匹配 名称[3 or 4]300x700  ,  取出数字，
            Dim sizeStr As String = reg.GetSizeStr(value)
            Dim w As Double, h As Double
            If BelneVia.RegexClass.SplitSizeStr(sizeStr, w, h) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(w)
                beamDim.Height = CInt(h)
            End If
            ' Here the name is what remains once the size text is removed.
            Dim qz As String = value.Replace(sizeStr, "").Trim
            beamDim.Name = qz

        ElseIf reg.Regex3.IsMatch(value) Then
            ' 匹配大滑板梁，名称（3 or 4）(12 or 10)700*700
            If Not reg.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If
            Dim qzmcIndex = value.IndexOf("(")
            If qzmcIndex = -1 Then
                qzmcIndex = value.IndexOf("（")
            End If
            If qzmcIndex = -1 Then Return False
            Dim qzName As String = value.Substring(0, qzmcIndex).Trim
            beamDim.Name = qzName
            Dim sizeStr As String = reg.GetSizeStr(value)
            Dim w As Double, h As Double
            If BelneVia.RegexClass.SplitSizeStr(sizeStr, w, h) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(w)
                beamDim.Height = CInt(h)
            End If

        ElseIf reg.Regex4.IsMatch(value) Then
            '插入构件或普通名称
            Dim name As String = value.Trim
            beamDim.Name = name
            ' A cantilever beam gets a fixed span of 1 and a fixed span string.
            If name.Contains(BeamInfo.ECantileverBeam.悬挑梁.ToString()) Then    ' 悬挑梁
                beamDim.SpanNum = 1
                beamDim.SpanStr = "(1)[3"
            End If

        Else
            ' 匹配 名称(3 or 4)400x700 ，根据正则获取
            Dim reg5 As New System.Text.RegularExpressions.Regex("^([\u4e00-\u9fa5a-zA-Z0-9]{0,})[\(（]([0-9a-z]{1,2})[\)\）]{0,1}$")
            If Not reg5.IsMatch(value) Then
                Return False
            End If
            '经典算法，可以尝试换正则
            If Not reg.GetBracketContentByBeam(value, beamDim.SpanNum, beamDim.SpanStr) Then
                Return False
            End If
            Dim qzmcIndex = value.IndexOf("(")
            If qzmcIndex = -1 Then
                qzmcIndex = value.IndexOf("（")
            End If
            If qzmcIndex = -1 Then Return False
            Dim qzName As String = value.Substring(0, qzmcIndex).Trim
            beamDim.Name = qzName
            Dim sizeStr As String = reg.GetSizeStr(value)
            Dim w As Double, h As Double
            If BelneVia.RegexClass.SplitSizeStr(sizeStr, w, h) Then
                beamDim.IsRecoSize = True
                beamDim.Width = CInt(w)
                beamDim.Height = CInt(h)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads an opening size from the last number in the name: its first two characters plus "00"
    ''' give the width, and the rest plus "00" gives the height. For "M1021" the match "1021" yields
    ''' 1000 by 2100.
    ''' </summary>
    Public Shared Function GetMcdSize(ByVal name As String, ByRef pDim As McdDim) As Boolean
        Dim w As Integer
        Dim h As Integer
        Dim text As String = Nothing

        ' Matches digits, any one optional character, then more digits, so "10.21" is also taken
        ' as a single number.
        Dim reg As New System.Text.RegularExpressions.Regex("(\d+.?\d+)")
        If BelneVia.RegexClass.IsMappingSize(name) Then
            Return False
        End If

        If reg.IsMatch(name) Then
            Dim mcd = reg.Matches(name)
            Dim nextSize As String = mcd(mcd.Count - 1).Value
            ' Numbers shorter than four characters cannot supply both width and height, so they
            ' are rejected.
            If nextSize.Length < 4 Then
                Return False
            End If
            Dim str As String = nextSize(0) & nextSize(1) & "00"
            Dim str2 As String = nextSize.Substring(2) & "00"
            w = CInt(str)
            h = CInt(str2)
            text = name
        End If

        If text Is Nothing Then
            Return False
        Else
            ' pDim is written only when both values are positive; for "10.21" the height text
            ' ".2100" converts to 0 and the call fails.
            If w <= 0 OrElse h <= 0 Then
                Return False
            Else
                pDim.Width = w
                pDim.Height = h
                pDim.IsDefault = False
                pDim.Text = text
                Return True
            End If
        End If
    End Function

End Class
End Namespace
