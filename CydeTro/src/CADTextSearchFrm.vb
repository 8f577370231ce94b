Imports MxDrawXLib
Imports RaldaZa.MxBase.MxGraphic

''' <summary>
''' Text find: lists every TEXT and MTEXT of the drawing whose content matches, optionally with the
''' texts inside block references, in a TextResultFrm. Texts inside blocks are reached by exploding a
''' copy of each block into the drawing; those copies are kept in lisBlockExplodeEntities and erased
''' when the result list closes (or when this form closes).
''' </summary>
Public Class CADTextSearchFrm
    Inherits BelneVia.Command.ExcuteFormCmdBase

    '块炸开后临时加入图纸的实体
    Public lisBlockExplodeEntities As New List(Of MxDrawEntity)

    Private MxCadObj As AxMxDrawXLib.AxMxDrawX

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function Executing(ByVal pCadObj As AxMxDrawXLib.AxMxDrawX, ByVal ParamArray inargs() As Object) As Boolean
        MxCadObj = pCadObj
        Me.Show(PubModule.AppUiManager.MainForm)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "字符处理.文字查找"
    End Function

    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        If txtFindText.Text = "" Then
            MessageBox.Show(Me, "查找内容不能为空,请输入查找内容", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        EraseExplodeEntities()
        MxCadObj.MakeCurrentOcx()

        Dim results As New List(Of StringData)
        For Each entity As MxDrawEntity In GraphicFilter.GetAllEntity("", "TEXT,MTEXT", True)
            AddIfMatch(entity, TextClass(entity), results)
        Next
        If chkBlockText.Checked Then
            Dim space As MxDrawBlockTableRecord = MxCadObj.GetDatabase().CurrentSpace()
            For Each blockRef As MxDrawEntity In GraphicFilter.GetAllEntity("", "INSERT", True)
                For Each piece As MxDrawEntity In GraphicParameter.ExplodeEntity(blockRef, False)
                    ' Only the texts of the block are put into the drawing, so the list can show them.
                    If Not (TypeOf piece Is MxDrawText OrElse TypeOf piece Is MxDrawMText) Then Continue For
                    space.AddEntity(piece)
                    lisBlockExplodeEntities.Add(piece)
                    AddIfMatch(piece, "块内文字", results)
                Next
            Next
        End If

        If results.Count = 0 Then
            EraseExplodeEntities()
            MessageBox.Show(Me, "未找到匹配的文字", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim resultFrm As New TextResultFrm
        resultFrm.MxCadObj = MxCadObj
        resultFrm.pForm = Me
        resultFrm.gcColorSetting.DataSource = results
        ' The result list shows this form again when it closes.
        Me.Visible = False
        resultFrm.Show(PubModule.AppUiManager.MainForm)
    End Sub

    Private Sub AddIfMatch(entity As MxDrawEntity, textClass As String, results As List(Of StringData))
        Dim content As String = TextContent(entity)
        If Not IsMatch(txtFindText.Text, content, chkFullWordMatch.Checked, chkCaseSensitive.Checked) Then Return
        results.Add(New StringData With {.Data = entity, .pWord = content, .pClass = textClass})
    End Sub

    Private Shared Function TextClass(entity As MxDrawEntity) As String
        If TypeOf entity Is MxDrawText Then Return "单行文字"
        Return "多行文字"
    End Function

    Private Shared Function TextContent(entity As MxDrawEntity) As String
        If TypeOf entity Is MxDrawText Then Return CType(entity, MxDrawText).TextString
        Return CType(entity, MxDrawMText).Contents
    End Function

    ''' <summary>
    ''' Full word: the whole text equals the find text. Otherwise the find text is a part of it,
    ''' compared without regard to case unless caseSensitive.
    ''' </summary>
    Private Shared Function IsMatch(findText As String, content As String, fullWord As Boolean, caseSensitive As Boolean) As Boolean
        If content Is Nothing Then Return False
        Dim comparison = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        If fullWord Then Return String.Equals(content, findText, comparison)
        Return content.IndexOf(findText, comparison) >= 0
    End Function

    Private Sub EraseExplodeEntities()
        For Each entity In lisBlockExplodeEntities
            Try
                entity.Erase()
            Catch
            End Try
        Next
        lisBlockExplodeEntities.Clear()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub CADTextSearchFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PubModule.AppUiManager.GuidanceTool.SetInfo("文字查找")
    End Sub

    Private Sub CADTextSearchFrm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        EraseExplodeEntities()
        If MxCadObj IsNot Nothing Then MxCadObj.UpdateDisplay()
        PubModule.AppUiManager.GuidanceTool.SetInfo("就绪")
    End Sub
End Class
