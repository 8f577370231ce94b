' Gives floor-slab rebar instances their boundary polylines, either from linked range entities
' listed by handle or from vertices stored in the instance's custom data. It also clips the
' rebar's board line to such a polyline. Three concrete classes derive from the abstract base. Two
' of them share a type-switch property that rebinds the instance to a symbol of the chosen type,
' then calls AssertBoardRebar and raises the add-instance-end event. The third adds left and right
' overhang lengths and an annotation start position. Every property reads and writes mCus keys,
' and each accepted write re-runs AssertBoardRebar.
Imports System.ComponentModel
Imports MxDrawXLib
Imports BelneVia.Sort
Imports RenraRio.XDbSymble
Imports RaldaZa.MxBase.MxGraphic
Imports RenraRio.CxEvent
Imports RaldaZa.MxBase.MxMath

Namespace XDbInstance
    ''' <summary>
    ''' Abstract base for the three classes below, which supply GetGuid values and property-grid
    ''' members.
    ''' </summary>
    Public MustInherit Class XInstanceBoardSlj : Inherits XInstanceBoardRebar


        Protected Sub New()
            MyBase.New()
        End Sub
#Region "属性"
        ''' <summary>
        ''' 楼板筋范围绘制方式  0 自动 大于 0 为手写
        ''' </summary>
        <Browsable(False)>
        Public Property RangeUseCount() As Integer
            Get
                ' GetBoardRebarRange treats this stored long as the vertex count of a hand-drawn
                ' range; 0 means ranges come from the entities listed in BoardList.
                Return mCus.GetLong("范围编号")
            End Get
            Set(ByVal value As Integer)
                mCus.SetLong("范围编号", value)
            End Set
        End Property
#End Region
#Region "函数"

        ''' <summary>
        ''' 获取楼板筋内的范围线
        ''' </summary>
        Public Function GetBoardRebarRange() As List(Of MxDrawPolyline)
            ' The automatic case yields one polyline per matching linked range; the manual case
            ' always yields exactly one polyline.
            Dim res As New List(Of MxDrawPolyline)
            If RangeUseCount = 0 Then
                Dim bandIds As String() = Nothing
                ' BoardList is a comma-separated list of entity handles; empty segments, as in
                ' "a,,b", are skipped below.
                bandIds = Split(BoardList, ",")

                If bandIds.Count > 0 Then
                    For Each lineId As String In bandIds
                        If lineId = "" Then
                            Continue For
                        End If
                        ' A handle that no longer resolves to an object is skipped, so a deleted
                        ' range entity silently drops out of the result.
                        Dim obj = m_DbM.CptCadObj.HandleToObject(lineId)
                        If obj Is Nothing Then
                            Continue For
                        End If

                        Dim ent As MxDrawEntity = obj
                        ' Only entities whose wrapper reports component type "楼板筋范围" contribute;
                        ' any other linked entity is ignored.
                        Dim comp As XInstance = XElementCreate.CreateAttrBase(m_DbM.CptCadObj, ent)
                        If Not comp Is Nothing Then
                            If comp.ComponentType = "楼板筋范围" Then
                                Dim ra As XInstanceBoard = comp
                                res.Add(ra.GetGeometry)
                            End If
                        End If
                    Next
                End If
            Else
                Dim pline As New MxDrawPolyline
                ' Manual vertices are keyed from 1000: with RangeUseCount = 3 the loop reads
                ' "点1000"/"凸度1000" through "点1002"/"凸度1002", adding each point with its bulge in
                ' loop order.
                For i = 1000 To 1000 + RangeUseCount - 1
                    pline.AddVertexAt(mCus.GetPoint("点" & i), mCus.GetDouble("凸度" & i), -1, -1)
                Next
                ' Closing the polyline joins the last vertex back to the first, so it bounds a
                ' region.
                pline.IsClosedStatus = True
                res.Add(pline)
            End If
            Return res
        End Function

        ''' <summary>
        ''' Replaces boardLineFirstPt and boardLineSecondPt with two crossings on pPolyline. If the
        ''' board line itself misses, a short probe parallel to it is tried instead. The stored
        ''' points stay unchanged unless exactly two crossings are found.
        ''' </summary>
        Public Sub GetNewPts(pPolyline As MxDrawPolyline)
            Dim line As New MxDrawLine
            line.StartPoint = Me.boardLineFirstPt
            line.EndPoint = Me.boardLineSecondPt

            ' McExtendOptionNeither extends neither entity, so only real crossings of the segment
            ' are returned.
            Dim pts As MxDrawPoints = line.IntersectWith(pPolyline, MCAD_McExtendOption.McExtendOptionNeither)

            ' No crossing means the board line does not touch the boundary, so the fallback probe
            ' through the polyline's bounding-box centre is tried.
            If pts Is Nothing OrElse pts.Count = 0 Then

                Dim pt1 As MxDrawPoint = New MxDrawPoint
                Dim pt2 As MxDrawPoint = New MxDrawPoint
                pPolyline.GetBoundingBox(pt1, pt2)
                Dim pt As MxDrawPoint = GeometryMath.GetCenterPoint(pt1, pt2)
                ' The probe is 200 units long, centred on the box centre and rotated to the board
                ' line's angle. Example: centre (500,300) and a vertical board line give a probe
                ' from (500,200) to (500,400). It only hits boundary edges within 100 units of the
                ' centre.
                Dim l1 As MxDrawLine = GraphicConstruct.ConstructLine(pt.x - 100, pt.y, pt.x + 100, pt.y)
                l1.Rotate(pt, GeometryMath.GetLineRadian(line.StartPoint, line.EndPoint))
                pts = l1.IntersectWith(pPolyline, MCAD_McExtendOption.McExtendOptionNeither)
                If Not pts Is Nothing Then
                    If pts.Count = 2 Then
                        Dim pt3 As MxDrawPoint = New MxDrawPoint
                        Dim pt4 As MxDrawPoint = New MxDrawPoint
                        pt3 = pts.Item(0)
                        pt4 = pts.Item(1)
                        ' The pair is put into a fixed order (mode 2), so which point becomes
                        ' first does not depend on intersection order.
                        OrderClass.PtOrder(pt3, pt4, 2)
                        Me.boardLineFirstPt = pt3
                        Me.boardLineSecondPt = pt4
                    End If
                End If
                ' The fallback result is final; the two-crossing block below is meant only for the
                ' board line's own intersections.
                Exit Sub
            End If

            ' One crossing, such as a line ending inside the boundary, or more than two crossings
            ' on a concave boundary leaves the points unchanged.
            If pts.Count = 2 Then
                Dim p1 As MxDrawPoint = New MxDrawPoint
                Dim p2 As MxDrawPoint = New MxDrawPoint
                p1 = pts.Item(0)
                p2 = pts.Item(1)
                OrderClass.PtOrder(p1, p2, 2)
                Me.boardLineFirstPt = p1
                Me.boardLineSecondPt = p2
            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Concrete class with type code 10018, whose grid property switches the instance's type.
    ''' </summary>
    Public Class XInstanceBoardMj : Inherits XInstanceBoardSlj

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The getter shows the current ComponentType. Setting a value rebinds the instance to a
        ''' symbol of that type on its floor.
        ''' </summary>
        <DisplayName("类型转换")>
        <PropertyOrder(3)>
        <Category("构件属性")>
        <TypeConverterAttribute(GetType(TypeConverter))>
        Public Property ChangeMeType As String
            Get
                Return Me.ComponentType
            End Get
            Set(ByVal value As String)
                ' The first symbol of the chosen type whose FullName equals this instance's is
                ' reused. Its handle becomes the block name, its instance layer is copied, and
                ' SetData applies its data.
                Dim syms As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(value, Me.FloorId)

                Dim ifcontinue As Boolean = False
                For Each sym As XSymble In syms
                    If sym.FullName = Me.FullName Then
                        XComponentParam.SetBlockName(Me.mCus, sym.GetHandle)
                        Me.mCus.Layer = sym.GetInstanceLayer
                        SetData(sym, mCus, True)
                        ifcontinue = True
                        Exit For
                    End If
                Next
                ' With no match, a new board-rebar symbol is created from this floor, Name, the
                ' chosen type and bjBz, and bound the same way.
                If Not ifcontinue Then
                    Dim m_Rebar As XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(Me.FloorId, Me.Name, value, Me.bjBz, Nothing)
                    XComponentParam.SetBlockName(Me.mCus, m_Rebar.GetHandle)
                    Me.mCus.Layer = m_Rebar.GetInstanceLayer
                    SetData(m_Rebar, mCus, True)
                End If
                ' Data is applied before AssertBoardRebar, and the event fires last with this
                ' entity, so listeners see the rebuilt instance.
                AssertBoardRebar()
                m_DbM.RaiseAddInstanceEnd(Nothing, New AddInstanceEndEventArgs(Me.GetEntity))
            End Set
        End Property

        ''' <summary>
        ''' Type code separating this class from its siblings (10019 and 10020).
        ''' </summary>
        Public Overrides Function GetGuid() As Integer
            Return 10018
        End Function

        ''' <summary>
        ''' Supplies the property grid's drop-down for the type-switch property.
        ''' </summary>
        Public Class TypeConverter : Inherits StringConverter

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Reports every source type as convertible, so the grid can pass its string values
            ''' back through the converter.
            ''' </summary>
            Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim items As String = ""
                ' The list is keyed on display name. For any other name, items stays "" and Split
                ' yields one empty entry.
                Select Case context.PropertyDescriptor.DisplayName
                    Case "类型转换"
                        items = "LJMJ,LJDJ"
                End Select
                Dim itemr As String() = items.Split(",")
                Return New StandardValuesCollection(itemr)
            End Function

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' Exclusive lists let the grid accept only the listed values, with no free text.
                Return True
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Concrete class with type code 10019. Its type switch matches XInstanceBoardMj's line for
    ''' line.
    ''' </summary>
    Public Class XInstanceBoardDj : Inherits XInstanceBoardSlj

        Public Sub New()
            MyBase.New()
        End Sub

        <Category("构件属性")> <PropertyOrder(3)> <TypeConverterAttribute(GetType(TypeConverter))>
        <DisplayName("类型转换")>
        Public Property ChangeMeType As String
            Get
                Return Me.ComponentType
            End Get
            Set(ByVal value As String)
                ' The same find-by-FullName-or-create rebinding as XInstanceBoardMj.ChangeMeType,
                ' followed by the same reassert and event.
                Dim syms As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(value, Me.FloorId)

                Dim ifcontinue As Boolean = False
                For Each sym As XSymble In syms
                    If sym.FullName = Me.FullName Then
                        XComponentParam.SetBlockName(Me.mCus, sym.GetHandle)
                        Me.mCus.Layer = sym.GetInstanceLayer
                        SetData(sym, mCus, True)
                        ifcontinue = True
                        Exit For
                    End If
                Next
                If Not ifcontinue Then
                    Dim m_Rebar As XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(Me.FloorId, Me.Name, value, Me.bjBz, Nothing)
                    XComponentParam.SetBlockName(Me.mCus, m_Rebar.GetHandle)
                    Me.mCus.Layer = m_Rebar.GetInstanceLayer
                    SetData(m_Rebar, mCus, True)
                End If
                AssertBoardRebar()
                m_DbM.RaiseAddInstanceEnd(Nothing, New AddInstanceEndEventArgs(Me.GetEntity))
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10019
        End Function

        ''' <summary>
        ''' Offers the same two choices as XInstanceBoardMj's converter.
        ''' </summary>
        Public Class TypeConverter : Inherits StringConverter

            Public Sub New()
            End Sub

            Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim items As String = ""
                Select Case context.PropertyDescriptor.DisplayName
                    Case "类型转换"
                        items = "LJMJ,LJDJ"
                End Select
                Dim itemr As String() = items.Split(",")
                Return New StandardValuesCollection(itemr)
            End Function

            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Concrete class with type code 10020 and no type switch. It adds overhang lengths and an
    ''' annotation start position.
    ''' </summary>
    Public Class XInstanceBoardKbmj : Inherits XInstanceBoardSlj

        Public Sub New()
            MyBase.New()
        End Sub

        <BelneVia.Sort.PropertyOrder(32)>
        <Category("钢筋信息"), DisplayName("左(下)挑长(mm)")>
        Public Property BjLeftSize As Integer
            Get
                Return mCus.GetLong("BjLeftSize")
            End Get
            Set(ByVal value As Integer)
                ' A negative value shows a message and leaves the stored value and rebar
                ' untouched. Values from 0 to 99 are stored as 0: 80 becomes 0, while 100 stays
                ' 100.
                If value < 0 Then
                    MsgBox("不能为负值", MsgBoxStyle.OkOnly, "提示")
                Else
                    If value < 100 Then
                        value = 0
                    End If
                    mCus.SetLong("BjLeftSize", value)
                    AssertBoardRebar()
                End If
            End Set
        End Property

        <BelneVia.Sort.PropertyOrder(33)>
        <Category("钢筋信息"), DisplayName("右(上)挑长(mm)")>
        Public Property BjRightSize As Integer
            Get
                Return mCus.GetLong("BjRightSize")
            End Get
            Set(ByVal value As Integer)
                ' Negatives are rejected here too. Unlike the left side there is no 100 threshold,
                ' so 80 is stored as 80.
                If value < 0 Then
                    MsgBox("不能为负值", MsgBoxStyle.OkOnly, "提示")
                Else
                    mCus.SetLong("BjRightSize", value)
                    AssertBoardRebar()
                End If
            End Set
        End Property


        <BelneVia.Sort.PropertyOrder(34)>
        <Category("钢筋信息"), DisplayName("标注起始位置")>
        <TypeConverterAttribute(GetType(BjTCTypeConverter))>
        Public Property bjTCType As String
            Get
                Return mCus.GetString("bjTCType")
            End Get
            Set(ByVal value As String)
                ' Nothing or "" is ignored. Only the three listed positions are stored and rebuild
                ' the rebar; any other string is silently dropped.
                If value Is Nothing Or value = "" Then
                Else


                    If value = "左侧起点" OrElse value = "右侧起点" OrElse value = "无起点" Then
                        mCus.SetString("bjTCType", value)
                        AssertBoardRebar()
                    End If

                End If
            End Set
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 10020
        End Function

        Public Class BjTCTypeConverter : Inherits StringConverter

            Public Sub New()
            End Sub

            Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim items As String = ""
                ' These three strings must match the ones the bjTCType setter accepts, or a grid
                ' choice would be discarded.
                Select Case context.PropertyDescriptor.DisplayName
                    Case "标注起始位置"
                        items = "左侧起点,右侧起点,无起点"
                End Select
                Dim itemr As String() = items.Split(",")
                Return New StandardValuesCollection(itemr)
            End Function

            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
        End Class

    End Class

End Namespace
