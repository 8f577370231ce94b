''' <summary>
''' Beam is an empty abstract base that ties the straight Girder and the curved ArcGirder to one
''' type. Each girder keeps its own supports and span records in lists. GirderGroupDataClass gathers
''' girders, line groups, size and offset records and supports for one group. LineGroupClass pairs
''' two drawn girder lines and gives a centre line that is computed from both lines when the first
''' is a polyline, and otherwise is whatever was last assigned.
''' </summary>
Public MustInherit Class Beam

End Class


''' <summary>
''' 直线梁类
''' </summary>
''' <remarks></remarks>
Public Class Girder
    Inherits Beam
    Public id As Integer                                        '编号
    Public groupId As Integer                                    '练组号

    Public lbz As Lbz
    ''' <summary>
    ''' ArrayList is untyped, so items come back as Object and readers must cast them.
    ''' </summary>
    Public llist0 As New ArrayList
    Public llist1 As New ArrayList
    Public bn As Boolean                                        '是否为主梁

    ''' <summary>
    ''' Created empty with the object, so callers can add supports without a Nothing check.
    ''' </summary>
    Public SupportList As New List(Of SupportClass)                  '跨内支座
    ''' <summary>
    ''' Also created empty; span records added here carry their own SpanDataID and support lists.
    ''' </summary>
    Public SpanDataList As New List(Of SpanDataClass)                '定位数据

    '弧形数据
    Public isArcGirder As Boolean = False                            '是否为弧形
    Public CenterLine As CadLib.GraphicsBlock                       '轴线
    Public originpt As CadLib.PointDouble                           '梁路径作为圆心，输入档距数据（段，跨，列，点，参数)作为半径、圆心角
    Public radius As Double                                         '输入档距数据（段，跨，列，点，参数)作为半径
    Public startang As Double                                       '输入档距数据（段，跨，列，点，参数)作为开始角度
    Public endAng As Double                                         '输入档距数据（段，跨，列，点，参数)作为半径结束角度
    Public mainGirder As Boolean = False                            '是否主梁

    '是否是悬挑梁
    Public IsCantilever As Boolean = False                          '是否悬挑梁    

    Public FoldGirder As Girder                                     '悬挑的时候保存主梁
End Class

''' <summary>
''' 弧形梁类
''' </summary>
''' <remarks></remarks>
Public Class ArcGirder
    Inherits Beam

    Public id As Integer                                        '编号
    Public groupId As Integer                                   '练组号
    Public lbz As Lbz
    Public originpt As CadLib.PointDouble                           '梁路径作为圆心，输入档距数据（段，跨，列，点，参数)作为半径、圆心角
    Public radius As Double                                         '输入档距数据（段，跨，列，点，参数)作为半径
    Public startang As Double                                       '输入档距数据（段，跨，列，点，参数)作为开始角度
    Public endAng As Double                                         '输入档距数据（段，跨，列，点，参数)作为半径结束角度
    Public bn As Boolean                                            '是否为主梁

    ''' <summary>
    ''' Kept apart from the supports inside each SpanDataClass; filling one does not fill the other.
    ''' </summary>
    Public SupportList As New List(Of SupportClass)                  '跨内支座
    Public SpanDataList As New List(Of SpanDataClass)                '定位数据

    Public mainGirder As Boolean = False                            '是否主梁

    '弧形数据

    Public arcCenterObj As CadLib.ArcBlock                          '中心线
    Public arcObj1 As PublicClass.GirderArcShape                    '梁1
    Public arcObj2 As PublicClass.GirderArcShape                    '梁2

End Class

''' <summary>
''' 梁跨数据类
''' </summary>
''' <remarks></remarks>
Public Class SpanDataClass
    Public id As Integer                                                '梁的id号  
    Public GirderLine1 As CadLib.GraphicsBlock                          '第一排梁线
    Public GirderLine2 As CadLib.GraphicsBlock                          '第二排梁线
    Public SpanDataID As Integer                                        '梁跨ID
    ''' <summary>
    ''' Starts as an empty list rather than Nothing for each new span record.
    ''' </summary>
    Public SupportList As New List(Of SupportClass)                     '支座列表
    Public Width As Integer                                             '横距
    Public Height As Integer                                            '纵距
End Class

''' <summary>
''' 支座类
''' </summary>
''' <remarks></remarks>
Public Class SupportClass
    Public groupId As Integer                                          '组合编号
    Public SupportGrap As CadLib.GraphicsBlock                        '支座轮廓
    Public CenterLine As CadLib.GraphicsBlock       '轴线
    Public SupportID As Integer                                       '支座ID
    Public TypeID As Integer '梁间距
    Public name As String
    Public Width As Double
    Public Height As Double
    Public pt As CadLib.PointDouble
End Class

''' <summary>
''' 梁组合数据类
''' </summary>
''' <remarks></remarks>
Public Class GirderGroupDataClass
    Public id As Integer '组合数据编号
    ''' <summary>
    ''' Stays False until some caller sets it.
    ''' </summary>
    Public ConfirmGirder As Boolean = False '表示是否确认梁

    Public GirderList As New List(Of Girder) '所有梁
    Public LineGroupList As New List(Of LineGroupClass) '梁线组

    Public GirderSizeList As New List(Of Lbz)                       '梁规格数据
    Public GirderOffsetList As New List(Of Lbz) '梁偏移量

    Public SupportList As New List(Of SupportClass) '柱帽

    ''' <summary>
    ''' Same Girder type as GirderList, so a girder may appear in several of these lists at once.
    ''' </summary>
    Public GirderSpanDataList As New List(Of Girder) '定位数据

    Public GirderGroupList As New List(Of Girder) '主梁组合数据

    Public RuleOneGirderSpandataList As New List(Of Girder) '第一条梁的组合数据
End Class

''' <summary>
''' 梁线组数据
''' </summary>
''' <remarks></remarks>
Public Class LineGroupClass
    Public GirderLine1 As CadLib.GraphicsBlock      '梁线1
    Public GirderLine2 As CadLib.GraphicsBlock      '梁线2
    ''' <summary>
    ''' Backing field for CenterLine1, read back only when GirderLine1 is not a PolyLineBlock.
    ''' </summary>
    Private CenterLine As CadLib.GraphicsBlock       '轴线

    Public Property CenterLine1 As CadLib.GraphicsBlock        '轴线
        Get

            ' For polyline pairs each read builds a new centre line from the two girder lines and
            ' ignores any stored value.
            If TypeOf GirderLine1 Is CadLib.PolyLineBlock Then
                Return GetGirderCenterLine()
            Else
                Return CenterLine
            End If

        End Get
        Set(ByVal value As CadLib.GraphicsBlock)

            ' The setter always stores, even for polyline pairs where the getter will not return
            ' this value.
            CenterLine = value
        End Set
    End Property

    ''' <summary>
    ''' 获取梁的两条线的中心线
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetGirderCenterLine() As CadLib.GraphicsBlock
        Dim plist(3) As CadLib.PointDouble
        Dim p1, p2 As CadLib.PointDouble
        GirderLine1.GetBegEndPoint(p1, p2)
        Dim p3, p4 As CadLib.PointDouble
        GirderLine2.GetBegEndPoint(p3, p4)
        plist(0) = p1
        plist(1) = p2
        plist(2) = p3
        plist(3) = p4
        '获取两个线之间的间距的一般
        Dim dis As Integer = CInt(GraphicsMathLib.ComponentMath.GetPtToLine(p1, p2, p3))
        GraphicsMathLib.ComponentMath.MoveByCross(plist(0), plist(1), CInt(dis / 2), plist(2))
        ' Runs after the line above, so plist(0) is already the shifted point when it serves as
        ' the reference here.
        GraphicsMathLib.ComponentMath.MoveByCross(plist(2), plist(3), CInt(dis / 2), plist(0))
        ' The centre line takes its end points from the first and last entries once PtOrder has
        ' reordered the array.
        OrderClass.PtOrder(plist, 5)
        ' Returns a new graphic on every call, so repeated reads of CenterLine1 do not share one
        ' object.
        Return GraphicsMathLib.LayerObjectClass.ConstructGraphy(plist(0), plist(3))
    End Function

End Class
