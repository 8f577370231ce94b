' Hosts one layer-picking panel that moves between tab pages and is re-initialised with the CAD
' control's current file name. Load creates the panel, subscribes to the control's open-file event
' and restores the last page index kept in a shared field. Changing tabs closes the panel's work,
' moves it to the new page and re-initialises it with that page's type string. Closing stores the
' page index, closes the panel's work, unsubscribes and resets the shared open flag.
Imports System.IO
Imports DevExpress.XtraBars.Navigation

Public Class WfPickLayer
    Public mxCadObj As New AxMxDrawXLib.AxMxDrawX
    ''' <summary>
    ''' 当前选中的页
    ''' </summary>
    Private Shared mPage As Integer = 0
    ''' <summary>
    ''' P1选中构件类型
    ''' </summary>
    ''' <remarks></remarks>
    Private typeStr As String = ""
    ''' <summary>
    ''' 窗体是否关闭
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared isOpen As Boolean = True

    Private pickLayerForm As CxDrawingManage.PickLayerUse

    Private Sub WfPickLayer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler mxCadObj.OpenFileComplete, AddressOf mxCadObj_OpenFileComplete
        ' Each instance builds its own panel once; isOpen is shared and FormClosed sets it back.
        If pickLayerForm Is Nothing Then
            pickLayerForm = New CxDrawingManage.PickLayerUse()
            pickLayerForm.Dock = DockStyle.Fill
            pickLayerForm.mxCadObj = Me.mxCadObj
            pickLayerForm.pWfPickLayer = Me
            ' On first load typeStr is still empty, because only a tab change assigns it.
            pickLayerForm.typeStr = typeStr
            Me.TabNavigationPage1.Controls.Add(pickLayerForm)
            Dim fileName As String = Path.GetFileNameWithoutExtension(mxCadObj.GetFileName())
            pickLayerForm.Init(fileName)
            isOpen = False
        End If
        Me.TabPane1.SelectedPageIndex = mPage
    End Sub

    Public Sub mxCadObj_OpenFileComplete(sender As Object, e As EventArgs) '打开文件监听 
        Dim fileName As String = Path.GetFileNameWithoutExtension(mxCadObj.GetFileName())
        pickLayerForm.Init(fileName)
    End Sub


    Private Sub WfPickLayer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        mPage = Me.TabPane1.SelectedPageIndex
        pickLayerForm.CloseFormOp()
        RemoveHandler mxCadObj.OpenFileComplete, AddressOf mxCadObj_OpenFileComplete
        isOpen = True
    End Sub

    Private Sub TabPane1_SelectedPageChanged(sender As Object, e As SelectedPageChangedEventArgs) Handles TabPane1.SelectedPageChanged
        ' With no previous page the panel is attached but not re-initialised.
        If e.OldPage IsNot Nothing Then
            pickLayerForm.CloseFormOp()
            Dim tabNavigationPage As TabNavigationPage = CType(e.OldPage, TabNavigationPage)
            ' Detaching the panel from the old page lets it be re-parented to the new page below.
            tabNavigationPage.Controls.Clear()
        End If
        ' Index maps to a type string, e.g. 6 gives 柱面; indices above 7 keep the previous string.
        If Me.TabPane1.SelectedPageIndex = 0 Then
            typeStr = "底层"
        ElseIf Me.TabPane1.SelectedPageIndex = 1 Then
            typeStr = "层1"
        ElseIf Me.TabPane1.SelectedPageIndex = 2 Then
            typeStr = "层2"
        ElseIf Me.TabPane1.SelectedPageIndex = 3 Then
            typeStr = "层3"
        ElseIf Me.TabPane1.SelectedPageIndex = 4 Then
            typeStr = "层4"
        ElseIf Me.TabPane1.SelectedPageIndex = 5 Then
            typeStr = "层5"
        ElseIf Me.TabPane1.SelectedPageIndex = 6 Then
            typeStr = "柱面"
        ElseIf Me.TabPane1.SelectedPageIndex = 7 Then
            typeStr = "顶面"
        End If
        Dim tabPage2 As TabNavigationPage = CType(e.Page, TabNavigationPage)
        tabPage2.Controls.Add(pickLayerForm)
        If e.OldPage IsNot Nothing Then
            pickLayerForm.typeStr = typeStr
            Dim fileName As String = Path.GetFileNameWithoutExtension(mxCadObj.GetFileName())
            pickLayerForm.Init(fileName)
        End If
    End Sub
End Class
