' Defines the designer part of a form that derives from ExcuteFormCmdBase and implements
' PickBoxChange1: it declares the form's state fields, builds its controls in the constructor and
' frees its component container on disposal.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Drawing.Drawing2D
Imports BelneVia.Command
Imports CxFmCommon.Attributes
Imports CxFmDBDM.DBDAO
Imports CxFmDBDM.MainAppDBVer01
Imports CxFmDBDM.MainAppDBDAO
Imports MxDrawXLib
Imports MxDrawXLib.MxDrawDispCmdConstants
Imports CxFmFunctionLibraryDM.CFuncCommon
Imports CxFmFunctionLibraryDM.GlobalDeclare
Imports CxFmToolDM.CADTool.AutoCAD
Imports CxFmFunctionLibraryDM
Imports CxDrawingManage.RegionImportAnalyse
Imports CxFmUIDM
Imports MxBase
Imports RebarChange
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraTreeList.Columns
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports CadLib.AutoCAD
Imports GraphicsMathLib
Imports CxFmToolDM
Imports DevExpress.XtraGrid.Views.Grid
Imports DevControlEx
Imports UserControlProject.uniDataGridView
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class JCTableChangeForm
    Inherits ExcuteFormCmdBase
    Implements PickBoxChange1

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox

    ''' <summary>
    ''' Shared, so every instance of the form sees this one value instead of each window having its
    ''' own.
    ''' </summary>
    Public Shared IsOpent As Boolean = False
    Dim listCells As List(Of Cell)
    ''' <summary>
    ''' Starts as Nothing, unlike the list and dictionary fields here, which are created along with
    ''' the form.
    ''' </summary>
    Dim xtable As Collection = Nothing
    Dim Ischeck As Boolean = False
    Dim IsMatch As Boolean = False
    Dim XMaxColumnCount As Int32 = 0
    Public NoNeedRow As Int32 = 0
    '从数据库查询的数据，缓存，用于表格刷新的时候直接调用
    Dim LisJCData As New List(Of JCData)
    Dim addID As Integer
    Dim lisNoSuccessId As New List(Of Integer)
    Shared isNoEditAdding As Boolean = False
    Dim TableToXml As New Dictionary(Of Long, Integer)
    Dim filterLisJCData As New List(Of JCData)
    Dim listHandle As New List(Of String)
    Dim selNum As Integer = 1

    ''' <summary>
    ''' InitializeComponent creates and wires the controls, so it must run before any of them is
    ''' used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
