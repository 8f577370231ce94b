' Written for 008: small members its classes read and no file held.
Imports MxDrawXLib

Namespace CxFmLib

    Partial Public Class GeneralDrawingMethod
        Partial Private Class PutOnCircle
            ''' <summary>The constructor's designer call; a drawing command has no controls to lay out.</summary>
            Private Sub InitializeComponent()
            End Sub
        End Class
    End Class

    Partial Public Class GeneralFunction
        Partial Private Class Deviation
            ''' <summary>The command's name as Deviation sets it.</summary>
            Private m_sName As String
        End Class
    End Class

    Partial Public Class CxMcd
        ' The opening kinds of the door, window and other-opening classes (their McdType).
        Protected Const Door As String = ComponentTypeDefine.Door
        Protected Const Window As String = ComponentTypeDefine.Window
        Protected Const Bao1 As String = ComponentTypeDefine.DoorWindowHole
    End Class

    Partial Public Class CustomBoardRebar
        ' Start values of the board-rebar command's texts.
        Private Const Cx_EmptyNull As String = ""
        Private Const Cx_Empty As String = ""
    End Class

    Friend Module DrawingColor
        ''' <summary>The colour as the control's Int32 (red in the low byte, as VB's RGB).</summary>
        Public Function ConvertColorToInt32(r As Integer, g As Integer, b As Integer) As Integer
            Return RGB(r, g, b)
        End Function
    End Module

    Partial Public Class GriderParagraph
        ''' <summary>Puts the two points in order of x, the smaller first.</summary>
        Private Shared Sub OrderPtByPt_X(ByRef pt1 As MxDrawPoint, ByRef pt2 As MxDrawPoint)
            If pt1.x > pt2.x Then
                Dim t As MxDrawPoint = pt1
                pt1 = pt2
                pt2 = t
            End If
        End Sub
    End Class

End Namespace
