' Loads a rebar definition for the current symbol into a vertical property grid and shows a
' matching template drawing in the MxDraw control. Set currXSymble first, then call RefreshData.
' It opens the template for the symbol's type, wraps the symbol in RebarIF or RebarCoreWall as the
' grid's selected object, and zooms the view to the drawn entities. The wrappers read and write
' the symbol's own fields, so grid edits change currXSymble directly.
Imports BelneVia
Imports RenraRio.DbUpdateUtil
Imports CxFmFunctionLibraryDM
Imports RenraRio
Imports RenraRio.XDbSymble
Imports System.ComponentModel
Imports RaldaZa.MxBase
Public Class TableRebarFrm

    ''' <summary>
    ''' Set by the caller before RefreshData. If it is Nothing, RefreshData erases the drawing
    ''' instead of loading a template.
    ''' </summary>
    Public currXSymble As XSymble = Nothing
    Private Sub TableRebarFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Posting the editor on mouse leave commits a value that is still being typed, so it reaches
    ''' the wrapped symbol even if the grid never lost focus through its own navigation.
    ''' </summary>
    Private Sub PropertyRebarDefine_MouseLeave(sender As Object, e As EventArgs) Handles PropertyRebarDefine.MouseLeave


        If PropertyRebarDefine.Focused = False Then
            PropertyRebarDefine.PostEditor()

        End If
    End Sub

    ''' <summary>
    ''' Each committed cell change calls RefreshLookUpAttr.
    ''' </summary>
    Private Sub PropertyRebarDefine_CellValueChanged(sender As Object, e As DevExpress.XtraVerticalGrid.Events.CellValueChangedEventArgs) Handles PropertyRebarDefine.CellValueChanged
        RefreshLookUpAttr()
    End Sub
    ''' <summary>
    ''' Clears the grid rows first, so a symbol of an unhandled type leaves the grid empty while the
    ''' view still zooms to whatever entities exist.
    ''' </summary>
    Public Sub RefreshData()

        PropertyRebarDefine.Rows.Clear()

        Me.AxMxDrawX1.MakeCurrentOcx()

        ' With no symbol, every entity is erased and the display is redrawn. If GetAllEntity
        ' returns Nothing, it exits without redrawing.
        If currXSymble Is Nothing Then
            Dim ents() As MxDrawXLib.MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", Nothing, False)
            If ents Is Nothing Then
                Exit Sub
            End If
            For Each ent As MxDrawXLib.MxDrawEntity In ents
                ent.Erase()
            Next
            Me.AxMxDrawX1.UpdateDisplay()
            Exit Sub

        End If

        ' Only these two symbol types choose a template and fill the grid.
        If TypeOf (currXSymble) Is XSymbleIndependentFoundation Then
            projDBManage.OpenDwg(Me.AxMxDrawX1, projDBManage.SystemPath & "\模板dwg\独立基础配筋.dwg")

            Dim iFRebarData As New List(Of RebarIF)

            ' The wrapper keeps a reference to currXSymble rather than a copy, and the grid gets a
            ' one-element array.
            Dim v_iFRebarData As New RebarIF(CType(currXSymble, XSymbleIndependentFoundation))
            iFRebarData.Add(v_iFRebarData)

            Me.PropertyRebarDefine.SelectedObjects = iFRebarData.ToArray

        ElseIf TypeOf (currXSymble) Is XSymbleCoreWall Then

            projDBManage.OpenDwg(Me.AxMxDrawX1, projDBManage.SystemPath & "\模板dwg\剪力墙配筋.dwg")
            Dim reberCoreWall As New List(Of RebarCoreWall)
            Dim v_reberCoreWall As New RebarCoreWall(CType(currXSymble, XSymbleCoreWall))
            reberCoreWall.Add(v_reberCoreWall)
            Me.PropertyRebarDefine.SelectedObjects = reberCoreWall.ToArray
        End If

        ' Everything below computes the union of the entities' bounding boxes and zooms to it.
        Dim collEnts() As MxDrawXLib.MxDrawEntity = MxGraphic.GraphicFilter.GetAllEntity("", Nothing, False)
        If collEnts Is Nothing Then
            Exit Sub
        End If

        ' The start values are inverted so the first valid box sets all four bounds. While minX >
        ' maxX, no box has been collected yet.
        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue
        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue

        Dim da_minPt As New MxDrawXLib.MxDrawPoint
        Dim da_maxPt As New MxDrawXLib.MxDrawPoint

        ' Example: boxes (0,0)-(10,5) and (-2,1)-(8,20) give extents (-2,0)-(10,20), and a zoom
        ' window of (-5,-3)-(13,23).
        For Each ent As MxDrawXLib.MxDrawEntity In collEnts
            ent.GetBoundingBox(da_minPt, da_maxPt)

            ' When a box comes back as Nothing, fresh points are made and refilled with the
            ' running extents, so da_minPt and da_maxPt stay usable after the loop. Before any
            ' valid box, they keep their default coordinates.
            If da_minPt Is Nothing OrElse da_maxPt Is Nothing Then
                da_minPt = New MxDrawXLib.MxDrawPoint
                da_maxPt = New MxDrawXLib.MxDrawPoint
                If minX <= maxX Then
                    da_minPt.x = minX
                    da_minPt.y = minY
                    da_maxPt.x = maxX
                    da_maxPt.y = maxY
                End If
                Continue For
            End If

            If minX > da_minPt.x Then minX = da_minPt.x
            If minY > da_minPt.y Then minY = da_minPt.y
            If maxX < da_maxPt.x Then maxX = da_maxPt.x
            If maxY < da_maxPt.y Then maxY = da_maxPt.y

            ' The accumulated extents are written back into the points, so after the last entity
            ' they hold the full union and not just that entity's box.
            da_minPt.x = minX
            da_minPt.y = minY
            da_maxPt.x = maxX
            da_maxPt.y = maxY
        Next

        ' Adds a 3-unit margin on every side of the extents.
        Me.AxMxDrawX1.ZoomWindow(da_minPt.x - 3, da_minPt.y - 3, da_maxPt.x + 3, da_maxPt.y + 3)
        Me.AxMxDrawX1.UpdateDisplay()


    End Sub
    ''' <summary>
    ''' Grid wrapper for a core wall symbol. The attributes set each property's category, display
    ''' label and position 1 to 3 in the grid.
    ''' </summary>
    Public Class RebarCoreWall

        Private mSy As XSymbleCoreWall
        Sub New(pXSymble As XSymbleCoreWall)
            mSy = pXSymble
        End Sub
        ''' <summary>
        ''' 水平分布钢筋
        ''' </summary>
        ''' <returns></returns>
        <Sort.PropertyOrder(1)>
        <Category("钢筋信息")>
        <DisplayName("水平分布钢筋")>
        Property spfb As String
            Get
                ' Reads and writes pass straight through to the symbol with no validation. The
                ' same holds for every property below.
                Return mSy.spfb
            End Get
            Set(value As String)
                mSy.spfb = value
            End Set
        End Property
        ''' <summary>
        ''' 垂直分布钢筋
        ''' </summary>
        ''' <returns></returns>
        <Category("钢筋信息")>
        <Sort.PropertyOrder(2)>
        <DisplayName("垂直分布钢筋")>
        Property czfb As String
            Get
                Return mSy.czfb
            End Get
            Set(value As String)
                mSy.czfb = value
            End Set
        End Property
        ''' <summary>
        ''' 拉筋
        ''' </summary>
        ''' <returns></returns>
        <DisplayName("拉筋")>
        <Category("钢筋信息")>
        <Sort.PropertyOrder(3)>
        Property qtljj As String
            Get
                Return mSy.qtljj
            End Get
            Set(value As String)
                mSy.qtljj = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid wrapper for an independent foundation symbol. It exposes four rebar strings in
    ''' positions 1 to 4, each backed by a field of mSy.
    ''' </summary>
    Public Class RebarIF

        Private mSy As XSymbleIndependentFoundation
        Sub New(pXSymble As XSymbleIndependentFoundation)
            mSy = pXSymble
        End Sub
        ''' <summary>
        ''' 纵向
        ''' </summary>
        ''' <returns></returns>
        <DisplayName("纵向底筋")>
        <Sort.PropertyOrder(1)>
        <Category("钢筋信息")>
        Property zxdj As String
            Get
                Return mSy.zxdj
            End Get
            Set(value As String)
                mSy.zxdj = value
            End Set
        End Property

        ''' <summary>
        ''' 横向
        ''' </summary>
        ''' <returns></returns>
        <Sort.PropertyOrder(2)>
        <DisplayName("横向底筋")>
        <Category("钢筋信息")>
        Property hxdj As String
            Get
                Return mSy.hxdj
            End Get
            Set(value As String)
                mSy.hxdj = value
            End Set
        End Property
        ''' <summary>
        ''' 纵向
        ''' </summary>
        ''' <returns></returns>
        <DisplayName("纵向面筋")>
        <Sort.PropertyOrder(3)>
        <Category("钢筋信息")>
        Property jdzxmj As String
            Get
                Return mSy.jdzxmj
            End Get
            Set(value As String)
                mSy.jdzxmj = value
            End Set
        End Property

        ''' <summary>
        ''' 横向
        ''' </summary>
        ''' <returns></returns>
        <Sort.PropertyOrder(4)>
        <DisplayName("横向面筋")>
        <Category("钢筋信息")>
        Property jdhxmj As String
            Get
                Return mSy.jdhxmj
            End Get
            Set(value As String)
                mSy.jdhxmj = value
            End Set
        End Property
    End Class
End Class
