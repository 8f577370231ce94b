' Shows the other symbols that share the input symbol's component type in a grid, and records the
' row the user focuses. On load, symbols of InXsymble's type are fetched for the active floor, or
' floor 0 for beams. They are sorted, the input symbol is dropped by FullName, and the rest are
' bound as node rows. Focusing a row copies its symbol into Xsymble and returns focus to MainForm,
' so InXsymble and MainForm must be set before the control loads.
Imports BelneVia
Imports RenraRio.XDbSymble
Imports CxFmLib.GeneralFunction
Imports FenreNexUI
Imports DevExpress.XtraEditors
Imports System.Windows.Forms

Imports RaldaZa.Constant
Imports RaldaZa.MxBase

Namespace CxFmLib
Public Class DropListControl
    Public Xsymble As XSymble
    Public MainForm As UserControl

    Public InXsymble As XSymble
    ''' <summary>
    ''' While set, focus changes are ignored, so a row focused during binding neither overwrites
    ''' Xsymble nor moves focus.
    ''' </summary>
    Private isFirst As Boolean
    ''' <summary>
    ''' Grid row wrapper: the grid shows Value, taken from FullName once at construction, and mSy
    ''' keeps the symbol it came from.
    ''' </summary>
    Public Class node
        Public mSy As XSymble
        Public Sub New(sy As XSymble)
            mSy = sy
            Me.Value = sy.FullName
        End Sub
        Public Property Value As String
    End Class
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If isFirst Then Return
        Xsymble = CType(GridView1.GetRow(e.FocusedRowHandle), node).mSy
        MainForm.Focus()
    End Sub

    Private Sub TreeList1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim floor As Integer = 0
        If Me.InXsymble.ComponentType <> XObjectType.Beam Then
            floor = m_UiM.ActivityFloor
        End If
        Dim lstAfterSortSy As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(Me.InXsymble.ComponentType, floor)
        lstAfterSortSy = CType(FenreNexCommon.Sort.SortObjClass.SortObject(lstAfterSortSy, ""), List(Of XSymble))

        Dim lstnode As New List(Of node)
        For Each sy In lstAfterSortSy
            ' Compared by FullName, so any symbol with the same full name is also hidden.
            If InXsymble.FullName = sy.FullName Then Continue For

            lstnode.Add(New node(sy))
        Next
        Me.isFirst = True
        Me.GridControl1.DataSource = lstnode
        Me.isFirst = False

    End Sub


End Class
End Namespace
