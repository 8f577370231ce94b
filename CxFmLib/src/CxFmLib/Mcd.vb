' Models a single segment between two points with a bulge, width, layer and linked wall, and
' checks it through GetError, which records error types with AddError. CxMcdArray collects CxMcd
' items and registers each item's layer with a CalLayerColor as it is added.
Namespace CxFmLib
    ''' <summary>
    ''' 迷宫档
    ''' </summary>
    Public Class Mcd
        Inherits ComponentBase

        Property Pt1 As MxDrawXLib.MxDrawPoint
        Property Pt2 As MxDrawXLib.MxDrawPoint
        Property McdDim As DorroVio.McdDim
        Property Bugle As Double
        Property Width As Integer
        Property Layer As String
        Property WallId As Long
        Public Sub New(pt1 As MxDrawXLib.MxDrawPoint, pt2 As MxDrawXLib.MxDrawPoint)
            Me.Pt1 = pt1
            Me.Pt2 = pt2
        End Sub
        Public Sub New(pt1 As MxDrawXLib.MxDrawPoint, pt2 As MxDrawXLib.MxDrawPoint, bugle As Double)
            Me.New(pt1, pt2)
            Me.Bugle = bugle
        End Sub
        Public Sub GetError()
            ' An McdDim left at its default value counts as a missing type.
            If Me.McdDim.IsDefault Then
                AddError(RenraRio.DB.CptErrorType.McdTypeNull)
            End If
            ' The segment length must match the dimension width within 10. For example, a width of
            ' 1000 accepts a length of 1008 but flags 1012.
            Dim len = Me.Pt1.DistanceTo(Me.Pt2)
            If Math.Abs(len - Me.McdDim.Width) > 10 Then
                AddError(RenraRio.DB.CptErrorType.McdWidthErr)
            End If
            ' A WallId of 0 means the item is not linked to any wall.
            If Me.WallId = 0 Then
                AddError(RenraRio.DB.CptErrorType.UnLinkWall)
            End If
        End Sub
    End Class

    Public Class CxMcdArray
        Implements BelneVia.Box.IADUS(Of CxMcd)

        Private mList As New List(Of CxMcd)

        Property LayerColor As New BelneVia.CalLayerColor

        Public ReadOnly Property Count As Integer Implements BelneVia.Box.IADUS(Of CxMcd).Count
            Get
                Return mList.Count
            End Get
        End Property

        ''' <summary>
        ''' Items whose layer is Nothing are dropped without notice, so Count can be smaller than
        ''' the number of items passed in.
        ''' </summary>
        Public Sub Add(arg As CxMcd) Implements BelneVia.Box.IADUS(Of CxMcd).Add
            If arg.Layer Is Nothing Then
                Return
            End If
            Me.LayerColor.AddLayer(arg.Layer)
            Me.mList.Add(arg)

        End Sub

        Public Sub AddRange(list As IEnumerable(Of CxMcd))
            ' A Nothing list is ignored.
            If list Is Nothing Then
                Return
            End If
            For Each arg In list
                ' Goes through Add so that the layer filter and layer registration apply to each
                ' item.
                Add(arg)
            Next

        End Sub

        ''' <summary>
        ''' Only the list entry is removed; the item's layer stays registered in LayerColor.
        ''' </summary>
        Public Sub Remove(index As Integer) Implements BelneVia.Box.IADUS(Of CxMcd).Remove
            Me.mList.RemoveAt(index)
        End Sub

        Public Function Item(index As Integer) As CxMcd Implements BelneVia.Box.IADUS(Of CxMcd).Item
            Return Me.mList(index)
        End Function

        Public Sub TestDraw(cadObj As AxMxDrawXLib.AxMxDrawX)

        End Sub

    End Class
End Namespace
