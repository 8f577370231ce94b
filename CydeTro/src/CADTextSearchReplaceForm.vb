' Provides a modeless search-and-replace tool for TEXT and MTEXT entities in an MxDraw drawing,
' run as a command through its base class. Executing stores the CAD control and resets the form.
' The first range entry loads every text entity into lisSelectEntities, and the other entry lets
' the user pick entities through a command run. btnTextFind filters that set into lisFindEntities,
' selects the hits and zooms to their combined extent. The previous/next buttons then move
' curSelectEntityNumber through the hits, and the replace buttons rewrite one or all of them with
' an escaped regular expression. A search with hits enables Replace All and Find Next, and
' navigating enables the rest.
Imports CxFmCommon.MessageHelper
Imports RaldaZa.MxBase
Imports System.Text.RegularExpressions
Imports MxDrawXLib

''' <summary>
''' Runs as a command of ExcuteFormCmdBase: Executing opens the form, and CommandRunning handles the
''' entity pick started by btnSelectRangle.
''' </summary>
Public Class CADTextSearchReplaceForm
    Inherits BelneVia.Command.ExcuteFormCmdBase


    ''' <summary>
    ''' Shared by all instances: ShowFrom refuses to show a second form while it is True, and
    ''' FormClosed clears it. Executing shows the form without consulting it.
    ''' </summary>
    Private Shared isShow As Boolean = False


    '正在响应用户选择实体
    Private isOnSelectEntity As Boolean

    '查找到的实体
    Private lisFindEntities As New List(Of MxDrawXLib.MxDrawEntity)
    '用户选择的文字实体
    Private lisSelectEntities As New List(Of MxDrawXLib.MxDrawEntity)


    '是否全字匹配
    Private fullWorldMatch As Boolean = False
    ''' <summary>
    ''' Kept in step with its check box by a CheckedChanged handler. btnTextFind passes it to
    ''' SearchTextEntity, and ReplaceTextEntity reads it directly.
    ''' </summary>
    Private caseSensitive As Boolean = False

    ''' <summary>
    ''' Index into lisFindEntities of the hit shown by the navigation buttons. btnTextFind resets it
    ''' to -1, so the first Find Next lands on index 0.
    ''' </summary>
    Private curSelectEntityNumber As Integer = 0   '当前选中的实体编号

    'MxCAd控件
    Private MxCadObj As AxMxDrawXLib.AxMxDrawX
    '定义正则表达式中需要转义的字符
    Private Shared ReadOnly hashRgxChar As New HashSet(Of Char) From {"*"c, "\"c, "["c, "]"c, "("c, ")"c, "{"c, "^"c, "$"c, "+"c, "?"c, "."c, "|"c}


    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
    End Sub


    '执行程序
    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        '初始化相关变量
        MxCadObj = pCadObj
        '初始化按钮状态
        btnReplaceOne.Enabled = False
        btnReplaceAll.Enabled = False
        btnFindLast.Enabled = False
        btnFindNext.Enabled = False
        ' MxCadObj must be assigned before this line. If this changes the index,
        ' SelectedIndexChanged fires, and its handler lists entities through the control.
        cboRangle.SelectedIndex = 0
        ' Shown modeless over the main window, so the drawing stays usable while the form is open.
        Me.Show(PubModule.AppUiManager.MainForm)


        Return True

    End Function

    Public Overrides Function GetName() As String
        Return "字符处理.文字查找替换"
    End Function


    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)

        ' Only btnSelectRangle_Click sets isOnSelectEntity before starting the command. Any other
        ' run returns here without touching the lists.
        If Not isOnSelectEntity Then
            Exit Sub
        End If
        ' The form is hidden while entities are picked in the drawing and shown again once the
        ' pick ends.
        Me.Visible = False
        PubModule.AppUiManager.GuidanceTool.SetInfo("请选择指定的文字实体")
        MxCadObj.ClearCurrentSelect()
        lisFindEntities.Clear()
        Dim selectEntities = GetEntityByUser("", "")
        ' An empty first pick is warned about and tried once more. A second empty pick leaves
        ' lisSelectEntities empty, which btnTextFind then reports.
        If selectEntities.Length = 0 Then
            '无实体
            MessageBox.Show(Me, "请选择至少一个文字实体", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            selectEntities = GetEntityByUser("", "")
        End If
        Dim allEntities = GetSelectEntity(Nothing)
        '保留选中实体
        For Each entity In selectEntities
            ' btnSelectRangle_Click already cleared the list, so the range becomes exactly this
            ' pick.
            lisSelectEntities.Add(entity)
        Next
        '更新标识
        isOnSelectEntity = False
        Me.Visible = True
        PubModule.AppUiManager.GuidanceTool.SetInfo("查找替换")

    End Sub


    '响应 ShowFrom 以确保只有一个副本
    Public Function ShowFrom(parentForm As Form) As Boolean

        ' Returns False without showing anything while a form is open, so callers can tell whether
        ' a new window appeared.
        If isShow Then
            Return False
        End If
        isShow = True

        Me.Show(parentForm)
        Return True
    End Function


    '文字查找
    Private Sub btnTextFind_Click(sender As Object, e As EventArgs) Handles btnTextFind.Click
        '获取设定的查找范围
        curSelectEntityNumber = -1
        ' Clears the previous highlight before the new hits are added to the current selection.
        MxCadObj.ClearCurrentSelect()
        If lisSelectEntities.Count = 0 Then
            MessageBox.Show(Me, "未选择实体,尚无选中实体可供查找", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' An empty find text is rejected here. With it, InStr in IsMatch would report a match for
        ' every entity.
        If txtFindText.Text = "" Then
            MessageBox.Show(Me, "查找内容不能为空,请输入查找内容", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        '查找实体集
        lisFindEntities = SearchTextEntity(txtFindText.Text, fullWorldMatch, caseSensitive, lisSelectEntities)
        '选中的查找实体
        For Each entity In lisFindEntities
            MxCadObj.AddCurrentSelect(entity.ObjectID, True, False)
        Next

        If lisFindEntities.Count = 0 Then
            MessageBox.Show(Me, "查找失败，请重新选择其它范围", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show(Me, "共发现" & lisFindEntities.Count & "处结果", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        '更新界面上按钮状态
        If lisFindEntities.Count = 0 Then
            btnReplaceOne.Enabled = False
            btnReplaceAll.Enabled = False
            btnFindLast.Enabled = False
            btnFindNext.Enabled = False
        Else
            ' Replace One and Find Last stay off because no hit is current until Find Next moves
            ' the index from -1 to 0.
            btnReplaceOne.Enabled = False
            btnReplaceAll.Enabled = True
            btnFindLast.Enabled = False
            btnFindNext.Enabled = True
        End If
        '将整个查找结果显示到视图中
        Dim firstPoint As New MxDrawXLib.MxDrawPoint
        Dim secondpoint As New MxDrawXLib.MxDrawPoint
        If lisFindEntities.Count = 0 Then
            Return
        End If

        ' The box starts from extreme values so the first bounding box always replaces them. The
        ' loop then keeps the smallest lower-left and the largest upper-right corner. Example:
        ' boxes (0,0)-(10,5) and (20,-3)-(25,4) give the window (0,-3)-(25,5).
        firstPoint.X = 1000000000000

        firstPoint.Y = 1000000000000

        secondpoint.X = -1000000000000

        secondpoint.Y = -1000000000000
        For Each entity In lisFindEntities
            Dim tempFirstPoint As New MxDrawXLib.MxDrawPoint
            Dim tempSecondPoint As New MxDrawXLib.MxDrawPoint
            entity.GetBoundingBox(tempFirstPoint, tempSecondPoint)
            '对于左下角点更新最小值
            If (tempFirstPoint.X < firstPoint.X) Then
                firstPoint.X = tempFirstPoint.X
            End If
            If (tempFirstPoint.Y < firstPoint.Y) Then
                firstPoint.Y = tempFirstPoint.Y
            End If
            '对于右上角点更新最大值
            If (tempSecondPoint.X > secondpoint.X) Then
                secondpoint.X = tempSecondPoint.X
            End If
            If (tempSecondPoint.Y > secondpoint.Y) Then
                secondpoint.Y = tempSecondPoint.Y
            End If
        Next
        ' One zoom shows every hit together, while the navigation buttons later bring single hits
        ' into view.
        MxCadObj.ZoomWindow(firstPoint.X, firstPoint.Y, secondpoint.X, secondpoint.Y)

    End Sub

    '选择范围
    Private Sub btnSelectRangle_Click(sender As Object, e As EventArgs) Handles btnSelectRangle.Click
        ' The old range and its buttons are reset before the pick, so old hits cannot be navigated
        ' or replaced until a new search.
        lisSelectEntities.Clear()
        btnReplaceOne.Enabled = False
        btnReplaceAll.Enabled = False
        btnFindLast.Enabled = False
        btnFindNext.Enabled = False
        '选择实体
        isOnSelectEntity = True
        ' Starts this form as a command. CommandRunning acts on it because isOnSelectEntity is now
        ' set.
        BelneVia.Command.ExcuteCmdManager.DoCommand(Me)

    End Sub

    Private Sub btnReplaceOne_Click(sender As Object, e As EventArgs) Handles btnReplaceOne.Click

        If lisFindEntities.Count = 0 Then

            Return
        End If

        If txtReplaceText.Text = "" Then
            MessageBox.Show(Me, "替换内容尚未指定", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The button is disabled after a search while the index is -1, and navigation enables it
        ' once the index names a hit.
        Dim replacedEntity As MxDrawEntity = lisFindEntities(curSelectEntityNumber)
        '替换操作
        ReplaceTextEntity(txtFindText.Text, txtReplaceText.Text, replacedEntity)

        ' Removing the hit shifts later ones down, so the same index now names the next hit.
        ' Example: with three hits and index 2, the list shrinks to two. Since 2 >= 2, Next and
        ' Replace One are disabled while Find Last stays on.
        lisFindEntities.Remove(replacedEntity)
        If curSelectEntityNumber >= lisFindEntities.Count Then
            btnReplaceOne.Enabled = False
            btnFindNext.Enabled = False
            btnFindLast.Enabled = lisFindEntities.Count > 0
        End If
        ' Redraws so the edited text shows at once.
        MxCadObj.UpdateDisplay()

    End Sub


    Private Sub btnReplaceAll_Click(sender As Object, e As EventArgs) Handles btnReplaceAll.Click
        '实体数量
        If lisFindEntities.Count = 0 Then
            Return
        End If

        If txtReplaceText.Text = "" Then
            MessageBox.Show(Me, "替换内容尚未指定", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Every hit is rewritten and the list is kept, so the count shown next is the number of
        ' entities processed.
        For Each replacedEntity In lisFindEntities
            ReplaceTextEntity(txtFindText.Text, txtReplaceText.Text, replacedEntity)
        Next

        MessageBox.Show(Me, "共替换" & lisFindEntities.Count & "处结果", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        MxCadObj.UpdateDisplay()
    End Sub

    Private Sub btnFindLast_Click(sender As Object, e As EventArgs) Handles btnFindLast.Click
        '三种情况：1.没有查找到的实体，2.查找到的实体且当前为第一个被查询的实体，且不止一个实体，3.一直处于最前面
        If curSelectEntityNumber = 0 Then
            MessageBox.Show(Me, "上一个实体不存在", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btnFindLast.Enabled = False
        Else
            curSelectEntityNumber -= 1
        End If
        btnReplaceOne.Enabled = True
        btnFindNext.Enabled = True


        ' Only this hit is highlighted, and PutEntityInView brings it into the view.
        Dim selectEntity = lisFindEntities(curSelectEntityNumber)
        MxCadObj.ClearCurrentSelect()
        MxCadObj.AddCurrentSelect(selectEntity.ObjectID, True, False)
        MxCadObj.PutEntityInView(selectEntity.ObjectID, 80.0)

    End Sub


    Private Sub btnFindNext_Click(sender As Object, e As EventArgs) Handles btnFindNext.Click
        '三种情况：1.没有查找到的实体，2.查找到的实体且当前为最后一个被查询的实体，且不止一个实体，3.一直处于最后面
        If curSelectEntityNumber = lisFindEntities.Count - 1 Then
            MessageBox.Show(Me, "下一个实体不存在", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            btnFindNext.Enabled = False
        Else
            curSelectEntityNumber += 1
        End If
        btnReplaceOne.Enabled = True
        btnFindLast.Enabled = True

        Dim selectEntity = lisFindEntities(curSelectEntityNumber)
        MxCadObj.ClearCurrentSelect()
        MxCadObj.AddCurrentSelect(selectEntity.ObjectID, True, False)
        MxCadObj.PutEntityInView(selectEntity.ObjectID, 80.0)
    End Sub

    '关闭窗体
    Private Sub btnDefine_Click(sender As Object, e As EventArgs) Handles btnDefine.Click
        ' Closing raises FormClosed, which resets the guidance text and isShow.
        Me.Close()
    End Sub

    Private Sub cbeRangle_TabIndexChanged(sender As Object, e As EventArgs) Handles cboRangle.SelectedIndexChanged
        ' Entry 0 means the whole drawing: the list is refilled with every TEXT and MTEXT entity
        ' and picking is disabled. Any other entry enables btnSelectRangle and keeps the current
        ' list until a pick.
        If cboRangle.SelectedIndex = 0 Then
            btnSelectRangle.Enabled = False
            '选择全部实体
            lisSelectEntities.Clear()
            '将全部文字实体添加到选择实体中
            MxCadObj.MakeCurrentOcx()
            Dim allEntity = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity("", "TEXT,MTEXT", False)
            For Each entity As MxDrawXLib.MxDrawEntity In allEntity
                lisSelectEntities.Add(entity)
            Next


        Else
            btnSelectRangle.Enabled = True
        End If
    End Sub

    Private Sub cbFullWordMatch_CheckedChanged(sender As Object, e As EventArgs) Handles chkFullWordMatch.CheckedChanged
        fullWorldMatch = chkFullWordMatch.Checked

    End Sub

    Private Sub cbCaseSensitive_CheckedChanged(sender As Object, e As EventArgs) Handles chkCaseSensitive.CheckedChanged
        caseSensitive = chkCaseSensitive.Checked
    End Sub


    Private Sub cadTextSearchReplaceForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Clearing isShow lets ShowFrom open the form again.
        PubModule.AppUiManager.GuidanceTool.SetInfo("就绪")
        isShow = False
    End Sub

    Private Function GetTextEntityContent(textEntity As MxDrawXLib.MxDrawEntity) As String
        Dim content As String = Nothing
        ' Single-line text is read from TextString, and any other entity is read through the
        ' control's GetMTextContent. ReplaceTextEntity, by contrast, writes MText through its
        ' Contents property.
        If TypeOf textEntity Is MxDrawXLib.MxDrawText Then
            content = CType(textEntity, MxDrawXLib.MxDrawText).TextString
        Else
            content = MxCadObj.GetMTextContent(textEntity.ObjectID)
        End If
        Return content
    End Function


    ''' <summary>
    ''' Full-word mode compares the whole string with "=", using LCase on both sides when case is
    ''' ignored. Example: "AB" matches only text that is exactly "AB" (or "ab" when case is ignored),
    ''' not "AB 1". The other modes match a substring, using LCase on both sides when case is ignored.
    ''' </summary>
    Private Shared Function IsMatch(inputText As String, stringText As String, isFullWordMatch As Boolean, isCaseSensitive As Boolean) As Boolean
        '全字匹配
        If isFullWordMatch Then
            If stringText = inputText OrElse (Not isCaseSensitive AndAlso LCase(stringText) = LCase(inputText)) Then
                Return True
            End If
        Else '非全字匹配
            If isCaseSensitive Then
                '区分大小写
                If InStr(stringText, inputText) > 0 Then
                    Return True
                End If
            Else '不区分大小写
                If InStr(LCase(stringText), LCase(inputText)) > 0 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Builds a pattern from the escaped find text, ignoring case unless caseSensitive is set.
    ''' Example: "ab" matches the whole run "ab" (or "AB" when case is ignored). A single pass
    ''' replaces every such run with txtReplaceText.Text. An empty find text changes nothing.
    ''' </summary>
    Public Sub ReplaceTextEntity(findText As String, replaceText As String, textEntities As MxDrawXLib.MxDrawEntity)

        If String.IsNullOrEmpty(findText) Then
            Return
        End If
        Dim newMatchString As String = Nothing

        ' Metacharacters are escaped first so they are read literally in the pattern.
        ' Example: "a.b" becomes "a\.b".
        For Each rgxChar As Char In findText.ToCharArray
            If hashRgxChar.Contains(rgxChar) Then
                newMatchString &= "\" & rgxChar
            Else
                newMatchString &= rgxChar
            End If
        Next
        ' The pattern is rebuilt on every call. The caseSensitive field, not a parameter, chooses
        ' the option.
        Dim matchRgx As New Regex(newMatchString, If(caseSensitive, RegexOptions.None, RegexOptions.IgnoreCase))
        If TypeOf textEntities Is MxDrawXLib.MxDrawText Then

            Dim textEntity As MxDrawXLib.MxDrawText = CType(textEntities, MxDrawXLib.MxDrawText)
            textEntity.TextString = matchRgx.Replace(textEntity.TextString, txtReplaceText.Text) '替换全部匹配

        ElseIf TypeOf textEntities Is MxDrawXLib.MxDrawMText Then
            Dim textEntity As MxDrawXLib.MxDrawMText = CType(textEntities, MxDrawXLib.MxDrawMText)
            textEntity.Contents = matchRgx.Replace(textEntity.Contents, txtReplaceText.Text) '替换全部匹配
        End If


    End Sub

    Public Function SearchTextEntity(inputText As String, fullWordMatch As Boolean, caseSensitive As Boolean, textEntities As List(Of MxDrawXLib.MxDrawEntity)) As List(Of MxDrawXLib.MxDrawEntity)
        Dim searchResults As New List(Of MxDrawXLib.MxDrawEntity)

        For Each textEntity As MxDrawXLib.MxDrawEntity In textEntities
            ' Hidden entities never become hits. Neither do entities whose layer is not found or
            ' is frozen, off or locked.
            If Not textEntity.Visible Then
                Continue For
            End If

            '图层检查
            Dim layerPointer = CType(MxCadObj.GetDatabase(), MxDrawXLib.MxDrawDatabase).GetLayerTable().GetAt(textEntity.Layer, True)
            If layerPointer Is Nothing OrElse layerPointer.IsFrozen OrElse layerPointer.IsOff OrElse layerPointer.IsLocked Then
                Continue For
            End If

            Dim textContent As String = GetTextEntityContent(textEntity)
            If IsMatch(inputText, textContent, fullWordMatch, caseSensitive) Then
                searchResults.Add(textEntity)
                Continue For
            End If
        Next
        Return searchResults
    End Function

    ''' <summary>
    ''' Rectangle variant: it collects TEXT and MTEXT between the two corner points and tests them
    ''' with IsMatch. It skips the visibility and layer checks of the list overload.
    ''' </summary>
    Public Function SearchTextEntity(firstPt As MxDrawXLib.MxDrawPoint, secondPt As MxDrawXLib.MxDrawPoint, inputText As String, fullWordMatch As Boolean, caseSensitive As Boolean) As List(Of MxDrawXLib.MxDrawEntity)
        Dim searchResults As New List(Of MxDrawXLib.MxDrawEntity)
        '范围内所有文字实体
        Dim textEntities = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityByRect(firstPt, secondPt, "", "TEXT,MTEXT")
        For Each textEntity As MxDrawXLib.MxDrawEntity In textEntities
            Dim textContent As String = GetTextEntityContent(textEntity)
            If IsMatch(inputText, textContent, fullWordMatch, caseSensitive) Then
                searchResults.Add(textEntity)
                Continue For
            End If
        Next
        Return searchResults
    End Function

    ''' <summary>
    ''' Escapes the same characters as ReplaceTextEntity. For an empty string the loop never runs,
    ''' so the result is Nothing rather than an empty string.
    ''' </summary>
    Public Shared Function TransferRegex(sourceString As String) As String
        Dim formatString As String = Nothing
        For Each rgxChar As Char In sourceString.ToCharArray
            If hashRgxChar.Contains(rgxChar) Then
                formatString &= "\" & rgxChar
            Else
                formatString &= rgxChar
            End If
        Next
        Return formatString
    End Function

    ''' <summary>
    ''' Builds an optional filter, with the entity type under code 5020 and the layer name under
    ''' code 8, and runs Select with mode 8. CommandRunning calls this after prompting for a pick.
    ''' The resbuf is released right after Select.
    ''' </summary>
    Public Shared Function GetEntityByUser(Optional entityType As String = "", Optional layerName As String = "") As MxDrawEntity()
        Dim rbf As MxDrawResbuf
        rbf = New MxDrawResbuf
        If Not String.IsNullOrWhiteSpace(entityType) Then
            rbf.AddStringEx(entityType, 5020)
        End If
        If Not String.IsNullOrWhiteSpace(layerName) Then
            rbf.AddStringEx(layerName, 8)
        End If
        Dim selectSet As MxDrawSelectionSet = New MxDrawSelectionSet()

        selectSet.Select(CType(8, MCAD_McSelect), Nothing, Nothing, rbf)
        Marshal.ReleaseComObject(rbf)

        If selectSet.Count = 0 Then
            ' none(-1) declares a zero-length array, so callers can test Length instead of
            ' checking for Nothing.
            Dim none(-1) As MxDrawEntity
            Return none
        End If

        ' The selection set is copied item by item into an array of Count elements, indexed 0 to
        ' Count - 1.
        Dim arr(selectSet.Count - 1) As MxDrawEntity
        For i = 0 To selectSet.Count - 1
            arr(i) = selectSet.Item(i)
        Next
        Return arr
    End Function

    ''' <summary>
    ''' Copies the selection the same way as GetEntityByUser, but uses mode 9 and the caller's
    ''' filter. That filter is not released here.
    ''' </summary>
    Public Shared Function GetSelectEntity(Optional rbfFilter As MxDrawXLib.MxDrawResbuf = Nothing) As MxDrawXLib.MxDrawEntity()
        Dim selectSet As MxDrawSelectionSet = New MxDrawSelectionSet()

        selectSet.Select(CType(9, MCAD_McSelect), Nothing, Nothing, rbfFilter)

        If selectSet.Count = 0 Then
            Dim none(-1) As MxDrawEntity
            Return none
        End If

        Dim arr(selectSet.Count - 1) As MxDrawEntity
        For i = 0 To selectSet.Count - 1
            arr(i) = selectSet.Item(i)
        Next
        Return arr
    End Function


    Private Sub CADTextSearchReplaceForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Sets the guidance text that FormClosed later resets.
        PubModule.AppUiManager.GuidanceTool.SetInfo("查找替换")
    End Sub
End Class
