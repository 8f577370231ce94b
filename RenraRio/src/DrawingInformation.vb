' Builds a read-only view of a stored drawing border, used to decide which sheet an annotation
' lies on. Name, floor numbers, component types, ID and the parent drawing's name are read live
' from the border, while the corner points are copied into CAD points once at creation. Instances
' come only from the two Create factories, because the constructor is private; the ID overload
' finds the border and then delegates to the border overload. A border with no floor numbers or no
' component types yields Nothing.
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxGeo

''' <summary>
''' 图纸信息封装类,用于判断标注的在哪张图纸上
''' </summary>
Public Class DrawingInformation

    Dim bode As DB.Border

    Public ReadOnly Property Name As String
        Get
            Return bode.Name
        End Get
    End Property
    ''' <summary>
    ''' 图纸边界最小坐标点
    ''' </summary>
    ''' <returns></returns>
    Public Property MinPoint As MxDrawXLib.MxDrawPoint
    ''' <summary>
    ''' 图纸边界最大坐标点
    ''' </summary>
    ''' <returns></returns>
    Public Property MaxPoint As MxDrawXLib.MxDrawPoint
    ''' <summary>
    ''' 楼层序号
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property FloorNum As List(Of Integer)
        Get
            Return bode.FloorNums
        End Get
    End Property
    ''' <summary>
    ''' 构件类型
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ComponentType As List(Of String)
        Get
            Return bode.ComponentTypes
        End Get
    End Property
    ''' <summary>
    ''' ID
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Id As Long
        Get
            Return bode.ID
        End Get
    End Property
    ''' <summary>
    ''' 图纸数字化的dwg图纸,一般为RVT的链接的原始图纸
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DwgName As String
        Get
            ' Requires the border's parent to be a DB.Drawing, since the cast throws for any other
            ' type.
            Return CType(bode.Parent, DB.Drawing).Name
        End Get
    End Property
    ''' <summary>
    ''' 处于参照状态
    ''' </summary>
    ''' <returns></returns>
    Public Property IsAxisRefer As Boolean
    Private Sub New()

    End Sub
    Public Shared Function Create(ByVal pBorder As DB.Border) As DrawingInformation
        If pBorder.FloorNums.Count = 0 OrElse pBorder.ComponentTypes.Count = 0 Then
            '不能构成有效的图纸信息返回空
            Return Nothing
        End If
        Dim info As New DrawingInformation
        info.bode = pBorder
        ' Z is fixed at 0, so the extents are planar.
        info.MinPoint = GraphicConstruct.ConstructPoint(pBorder.XMin, pBorder.YMin, 0)
        info.MaxPoint = GraphicConstruct.ConstructPoint(pBorder.XMax, pBorder.YMax, 0)
        Return info
    End Function
    Public Shared Function Create(ByVal id As Long) As DrawingInformation
        Dim lst = PubModule.m_DbM.ProjectDb.GetAllBorder
        Dim bor As DB.Border = Nothing
        ' Linear scan of every project border; the first matching ID wins, and an unknown ID
        ' returns Nothing.
        For Each i In lst
            If i.ID = id Then
                bor = i
                Exit For
            End If

        Next
        If bor Is Nothing Then
            Return Nothing
        End If
        If bor.FloorNums.Count = 0 OrElse bor.ComponentTypes.Count = 0 Then
            Return Nothing
        Else
            Return Create(bor)
        End If
    End Function
End Class
