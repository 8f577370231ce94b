' Defines a Windows Forms user control for editing reinforcing bars (rebar) on a drawing. It
' declares an ActiveX drawing control and a DevExpress bar manager with several toolbars, buttons,
' static items and combo box editors. It also keeps editing state: the current column symbol, the
' current column rebar, a command object and an edge-line helper. The constructor builds the
' designer controls, and Dispose releases the component container before the base control.
Imports BelneVia.Command
Imports RenraRio.DB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class RebarEdit
    Inherits System.Windows.Forms.UserControl

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The drawing control and the bar manager's bars, dock controls and editor items are declared
    ''' WithEvents, so Handles clauses can bind to their events.
    ''' </summary>
    Friend WithEvents AxMxDrawX1 As AxMxDrawXLib.AxMxDrawX
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents BarZj As DevExpress.XtraBars.Bar
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents BarGj As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarMain As DevExpress.XtraBars.Bar
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BtnPutZj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutGj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDeleteRebar As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutView As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarStaticItem3 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BtnZjName As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents BtnPutJj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutBj As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutFreedom As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutTwoPoint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarStaticItem5 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BtnGjName As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemComboBox2 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents BtnPutRectangle As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutMultline As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutCircle As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutArc As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RepositoryItemTextEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BtnPutFz As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPutAlignment As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDataModify As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' This field is public, so callers can assign the current column symbol directly. It stays
    ''' Nothing until something assigns it.
    ''' </summary>
    Public currXSymbleColunm As RenraRio.XDbSymble.XSymbleColunm
    Private currColumnRebar As RenraRio.DB.ColumnRebar
    ''' <summary>
    ''' This field starts as Nothing and holds an IExcuteCommand only after one is assigned.
    ''' </summary>
    Private icmd As IExcuteCommand = Nothing

    ''' <summary>
    ''' The helper is created along with each control instance, so it is not Nothing once
    ''' construction finishes.
    ''' </summary>
    Private mEageLineClass As New EageLineClass

    ''' <summary>
    ''' InitializeComponent must run first so the designer fields exist before any other member
    ''' touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block ensures the base class still disposes its window handle even if
        ' disposing the container throws.
        Try
            ' When disposing is False, the call comes from finalization, and the managed container
            ' must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
