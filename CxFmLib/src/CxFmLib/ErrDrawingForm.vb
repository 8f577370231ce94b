' Shows a non-modal list of drawing regions that have overlay errors, each paired with its error
' caption. ShowFrom must be called first. It resolves each id to a DrawingRegion through a
' LayerManager, collects ErrNode records into listErrNode, and shows the form only when at least
' one id matched. On load the list is bound to TreeList1. A left click on a row raises a selection
' event for that region and calls GeneralFunction.GetMoveBase on the CAD control, and the focused
' row is painted blue.
Imports DevExpress.XtraTreeList
Imports System.Windows.Forms
Imports RenraRio.CxEvent
Imports RenraRio
Imports DevExpress.XtraTreeList.Nodes


Namespace CxFmLib
Public Class ErrDrawingForm
    Inherits BelneVia.Command.ExcuteFormCmdBase
    Public mCadObj As AxMxDrawXLib.AxMxDrawX

    Private listErrNode As New List(Of ErrNode)
    Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
    End Sub

    ''' <summary>
    ''' Row record bound to TreeList1; the DisplayName attributes supply the column captions.
    ''' </summary>
    Private Class ErrNode
        ''' <summary>
        ''' 图纸范围图元
        ''' </summary>
        ''' <remarks></remarks>
        Public mIdGp As DrawingRegion
        Sub New(ByVal pGp As DrawingRegion, ByVal pErrText As String)
            mIdGp = pGp
            _ErrText = pErrText
            ' ID is copied from the region's Id, while ParentID stays at its default of 0.
            ID = pGp.Id

        End Sub
        <System.ComponentModel.DisplayName("图纸名称")>
        Public ReadOnly Property DwgName() As String
            Get
                Return mIdGp.Name
            End Get
        End Property

        Public Property [ID] As Long

        Public Property [ParentID] As Long

        Public Property [ImageIndex] As Integer
        <System.ComponentModel.DisplayName("错误原因")>
        Public ReadOnly Property ErrText() As String
            Get
                Return _ErrText
            End Get
        End Property
        Private _ErrText As String
    End Class

    Public Overrides Function GetName() As String
        Return "ErrDrawingForm"
    End Function

    Public Sub ShowFrom(ByVal listiD As List(Of Long), ByVal pCadObj As AxMxDrawXLib.AxMxDrawX)
        mCadObj = pCadObj
        Dim pDrawingLayerManager As New RenraRio.LayerManager(mCadObj)

        For Each lID As Long In listiD
            ' Ids with no matching region key are skipped silently, so the list can be shorter
            ' than listiD.
            Dim sKey As String = CxFmFunctionLib.PubConst.FrameNum.PRE + CStr(lID)
            If pDrawingLayerManager.DrawingRegionDic.ContainsKey(sKey) Then
                Dim pIdGp As DrawingRegion = pDrawingLayerManager.DrawingRegionDic(sKey)
                Dim sErrText As String = PubModule.m_DbM.ProjectDb.ErrorData.GetDwgOverlayErrData(lID).ErrCaption
                listErrNode.Add(New ErrNode(pIdGp, sErrText))
            End If
        Next

        ' Returning here keeps the form hidden, so Load never binds an empty list and
        ' Nodes.Item(0) has a node to read.
        If listErrNode.Count = 0 Then Return

        Me.Show(PubModule.m_UiM.MainForm)
        ' Puts the form's top-left corner on the CAD control's top-left corner in screen
        ' coordinates.
        Me.Location = mCadObj.PointToScreen(Point.Empty)

    End Sub


    Private Sub ErrDrawingForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TreeList1.DataSource = listErrNode

        TreeList1.FocusedNode = TreeList1.Nodes.Item(0)
    End Sub


    Private Sub TreeList1_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeList1.MouseDown

        If e.Button <> MouseButtons.Left Then Return

        'Get row index in of clicked node and use it
        Dim selectedRowHandle As DevExpress.XtraTreeList.TreeListHitInfo
        selectedRowHandle = TreeList1.CalcHitInfo(New Point(e.X, e.Y))

        ' The Nothing check below skips clicks that yield no data record.
        Dim pms As ErrNode = CType(TreeList1.GetDataRecordByNode(selectedRowHandle.Node), ErrNode)

        If pms Is Nothing Then Return

        ' Only the region's first floor and first type are passed on.
        PubModule.m_DbM.RaiseSelectDrawingOverlayErrorNode(Me, New SelectDrawingOverlayErrorNodeArgs(pms.mIdGp.Floors(0), pms.mIdGp.Types(0), False))

        GeneralFunction.GetMoveBase(mCadObj, Nothing)

    End Sub

    Private Sub tlGJClassify_CustomDrawNodeCell(ByVal sender As Object, ByVal e As CustomDrawNodeCellEventArgs) Handles TreeList1.CustomDrawNodeCell
        ' Only the focused node's cell background changes, and other rows keep their default
        ' colours.
        If e.Node.Focused Then
            e.Appearance.BackColor = Color.DodgerBlue
        End If
    End Sub
End Class
End Namespace
