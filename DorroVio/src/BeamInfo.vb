' Collects beam annotations read from a drawing and sorts them into a spatial grid. BeamDim pairs
' a beam label text with a leader polyline. AddDimLines builds that polyline from touching curve
' pieces, and GetDimLineEndLine finds the end line nearest the label. BeamSituDim gathers stacked
' size texts in order along a line perpendicular to the first text. BeamDimArray splits a region
' into cells of BoxBeamDim and BoxBeamSituDim buckets, routes each added item to the first cell it
' intersects, and records widths. Both CxBox properties are cached on first read, so geometry
' should be complete before they are used.
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports BelneVia.Sort
Imports MxDrawXLib
Imports BelneVia
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic

Public Class BeamInfo

    ''' <summary>
    ''' 悬挑梁
    ''' </summary>
    Public Enum ECantileverBeam As Integer
        ''' <summary>
        ''' A, B and XL are matched by their enum names as substrings of SpanStr in
        ''' GetCantileverBeam, and All is returned when none of them appears.
        ''' </summary>
        A
        B
        XL
        All
        ''' <summary>Looked for by its name in a beam's name</summary>
        悬挑梁
    End Enum

    Public Enum ENameMode As Short
        HasName
        NoName
        UserDefine
        ''' <summary>
        ''' Normal and 无名 take the values of HasName and NoName. Members after 无名 count on from 1,
        ''' so NotNumber gets 2, the same value as UserDefine.
        ''' </summary>
        Normal = HasName
        无名 = NoName
        NotNumber
        NoMode
        [Error]
        NullName
        NoNameH
        NoNameSpan
        Continuous
        PingMianLeak
        NAMEMODE3
        ECustom
        EAdd2
    End Enum

    Public Class BeamDim
        Implements Box.IGetCxBox
        ''' <summary>Beam type names kept in BeamType</summary>
        Public NotInheritable Class CBamStringDefine
            ''' <summary>Frame beam, the first of the BEAM_TYPE_n kinds</summary>
            Public Const CBamType_DDL As String = "BEAM_TYPE_1"
        End Class
        Public Property NameMode As ENameMode = ENameMode.HasName
        ''' <summary>
        ''' revit自带的id
        ''' </summary>
        ''' <returns></returns>
        Public Property RevitId As Long

        Public Property BeamType As String

        Public EntityName As MxDrawText
        Public EntiyPolyline As MxDrawPolyline
        Public Name As String
        Public Width As Integer
        ''' <summary>
        ''' IsHasSize treats Width 0 together with Height 10 as "no size", so this default of 10
        ''' marks a size that has not been set.
        ''' </summary>
        Public Height As Integer = 10
        ''' <summary>
        ''' Setting SpanNum directly does not touch SpanStr, so the two can disagree unless the
        ''' count comes through the SpanStr setter.
        ''' </summary>
        Public Property SpanNum As Integer
            Get
                Return pSpanNum
            End Get
            Set(value As Integer)
                pSpanNum = value
            End Set
        End Property

        Private pSpanNum As Integer = 1

        ''' <summary>
        ''' GetCantileverBeam scans this value before any SpanStr is set; "250" contains none of A,
        ''' B or XL, so the result is All.
        ''' </summary>
        Private pSpanStr As String = "250"  '自加的,标注上面的第二排

        Public Property SpanStr As String
            Get
                Return pSpanStr
            End Get
            Set(value As String)
                '跨数
                pSpanNum = RegexClass.GetSpanNum(value)
                ' The count was taken from the new text by RegexClass.GetSpanNum just before this,
                ' which keeps SpanNum in step with SpanStr.
                pSpanStr = value

            End Set
        End Property

        ''' <summary>
        ''' The checks are ordinal, case-sensitive Contains tests in the order A, B, XL, and the
        ''' first match wins. For example "3A" gives A, and a string holding both "B" and "XL" gives
        ''' B.
        ''' </summary>
        Public Function GetCantileverBeam() As ECantileverBeam
            If (Me.pSpanStr.Contains(ECantileverBeam.A.ToString)) Then
                Return ECantileverBeam.A
            ElseIf (Me.pSpanStr.Contains(ECantileverBeam.B.ToString)) Then
                Return ECantileverBeam.B
            ElseIf (Me.pSpanStr.Contains(ECantileverBeam.XL.ToString)) Then
                Return ECantileverBeam.XL
            Else
                Return ECantileverBeam.All
            End If
        End Function

        ''' <summary>
        ''' 是否识别到尺寸了
        ''' </summary>
        ''' <returns></returns>
        Public Property IsRecoSize As Boolean = False
        Public Property TextIds As New List(Of Long)
        ''' <summary>
        ''' False only while Width is still 0 and Height is still 10; any change to either makes it
        ''' true.
        ''' </summary>
        Public ReadOnly Property IsHasSize As Boolean
            Get
                If Width = 0 AndAlso
                        Height = 10 Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        ''得到梁标注的两个端线，一个端线的夹子带有尺寸标注和跨度标注

        Public Property DimFirstCxLines As New List(Of CxLine)
        Private pBox As Box.CxBox
        ''' <summary>
        ''' The box is built once, as the union of the label and polyline bounding boxes passed
        ''' through ScaleBox(100.0), and then reused. Curves added afterwards do not change it.
        ''' EntityName must be set before the first read.
        ''' </summary>
        Public ReadOnly Property CxBox As Box.CxBox Implements Box.IGetCxBox.CxBox
            Get
                If pBox IsNot Nothing Then Return pBox
                pBox = New Box.CxBox
                Dim pts = EntityName.GetBoundingBox2
                pBox.UnionBox(pts.Item(0), pts.Item(1))
                If EntiyPolyline IsNot Nothing Then
                    Dim ptsPolyline = EntiyPolyline.GetBoundingBox2
                    pBox.UnionBox(ptsPolyline.Item(0), ptsPolyline.Item(1))
                End If
                pBox.ScaleBox(100.0)
                Return pBox
            End Get
        End Property


        ''' <summary>
        ''' 添加梁标注的线
        ''' </summary>
        ''' <param name="curve"></param>
        Public Sub AddDimLines(ByVal curve As CxLine)
            ' A polyline is taken as-is only when none is held yet. Any other curve extends the
            ' held polyline at whichever end it meets within tolerance 2.0.
            If TypeOf (curve) Is MxDrawPolyline Then
                If EntiyPolyline Is Nothing Then
                    EntiyPolyline = curve
                End If
            ElseIf TypeOf (curve) Is MxDrawCurve Then
                If EntiyPolyline Is Nothing Then
                    ' The first plain curve becomes a two-vertex polyline running from its start
                    ' to its end.
                    EntiyPolyline = New MxDrawPolyline
                    EntiyPolyline.AddVertexAt(curve.GetStartPoint, 0.0, -1.0, -1.0)
                    EntiyPolyline.AddVertexAt(curve.GetEndPoint, 0.0, -1.0, -1.0)
                Else
                    ' When the curve meets the polyline's end, its far point is appended. A curve
                    ' joined end-to-end is walked backwards, so its start point is appended
                    ' instead.
                    If EntiyPolyline.GetEndPoint.IsEqualTo(curve.GetStartPoint, 2.0) Then
                        EntiyPolyline.AddVertexAt(curve.GetEndPoint, 0.0, -1.0, -1.0)
                    ElseIf EntiyPolyline.GetEndPoint.IsEqualTo(curve.GetEndPoint, 2.0) Then
                        EntiyPolyline.AddVertexAt(curve.GetStartPoint, 0.0, -1.0, -1.0)
                    ElseIf EntiyPolyline.GetStartPoint.IsEqualTo(curve.GetEndPoint, 2.0) Then
                        ' A curve that meets the polyline's start is handled by reversing the
                        ' polyline and appending. For example, polyline P0→P1 plus curve C→P0
                        ' becomes P1→P0→C.
                        EntiyPolyline = PolylineUtil.Reverse(EntiyPolyline)
                        EntiyPolyline.AddVertexAt(curve.GetStartPoint, 0.0, -1.0, -1.0)
                    ElseIf EntiyPolyline.GetStartPoint.IsEqualTo(curve.GetStartPoint, 2.0) Then
                        EntiyPolyline = PolylineUtil.Reverse(EntiyPolyline)
                        EntiyPolyline.AddVertexAt(curve.GetEndPoint, 0.0, -1.0, -1.0)
                    End If
                End If
            End If
        End Sub


#Region "得到识别的文字尺寸的端线，和标注跨线的端线"

        ''' <summary>
        ''' The label position is projected onto the polyline, and the polyline is oriented so its
        ''' start is the end nearer that projection before PolylineUtil.GetEndLine fills the two
        ''' points. Equal distances take the reversed branch. Both EntiyPolyline and EntityName must
        ''' be set.
        ''' </summary>
        Public Function GetDimLineEndLine() As CxLine
            Dim startFisrt As MxDrawPoint = Nothing
            Dim startSecond As MxDrawPoint = Nothing

            Dim textPosProjection = EntiyPolyline.GetClosestPointTo2(EntityName.Position, False)
            Dim distStart = textPosProjection.DistanceTo(EntiyPolyline.GetStartPoint)
            Dim distEnd = textPosProjection.DistanceTo(EntiyPolyline.GetEndPoint)

            If distStart < distEnd Then

                If Not PolylineUtil.GetEndLine(Me.EntiyPolyline, startFisrt, startSecond) Then
                    Throw New StackTraceException(New Exception("分析尺寸线出错"))
                End If

            Else
                ' The reversed polyline is kept in a local, so the EntiyPolyline field is not
                ' reassigned here.
                Dim polyline = PolylineUtil.Reverse(Me.EntiyPolyline)
                If Not PolylineUtil.GetEndLine(polyline, startFisrt, startSecond) Then
                    Throw New StackTraceException(New Exception("分析尺寸线出错"))
                End If
            End If

            Return New CxLine(startFisrt, startSecond)
        End Function

#End Region

    End Class


    ''' <summary>
    ''' 梁集中标注
    ''' </summary>
    Public Class BeamSituDim
        Implements BelneVia.Box.IGetCxBox

        ''' <summary>
        ''' Only this first text decides Width and Height, and only its bounding box is used when
        ''' the item is placed in a grid cell.
        ''' </summary>
        Public Property SizeText As MxDrawText

        ''' <summary>
        ''' 开始线,集中标注的时候,有多个文字,画一条尺寸标注的时候使用
        ''' </summary>
        Private StartLine As MxDrawLine
        ''' <summary>
        ''' 排序完成的文字列表(按文字的顺序,同时按照StartLine的顺序()
        ''' </summary>
        Private orderListPt As New List(Of MxDrawPoint)

        ''' <summary>
        ''' Kept parallel to orderListPt, index for index, so both lists must always be inserted
        ''' into together.
        ''' </summary>
        Private ListText As New List(Of MxDrawText)

        ''' <summary>
        ''' Width and Height are parsed from the first text. A 1000-unit reference line is then
        ''' drawn from its center, and every later text is ordered by its projection onto that line.
        ''' </summary>
        Public Sub New(ByVal pSizeText As MxDrawText)
            Me.SizeText = pSizeText

            Dim sizeStr = pSizeText.TextString

            RegexClass.GetMappingSize(sizeStr, Me.Width, Me.Height)

            ''做个中心线出去
            ListText.Add(pSizeText)
            Dim sizeTextCenterPt = GraphicParameter.GetTextCenterPt(pSizeText)
            ' The direction is the text rotation plus π/2. For horizontal text (rotation 0), the
            ' line runs straight up from the center.
            Dim extendPt = GeometryMath.GetExtendPoint(sizeTextCenterPt, GeometryMath.AddRadian(pSizeText.Rotation, Math.PI / 2.0), 1000)
            Me.StartLine = GraphicConstruct.ConstructLine(sizeTextCenterPt, extendPt)
            orderListPt.Add(sizeTextCenterPt)
        End Sub

        ''' <summary>
        ''' 添加当前集中标注的文字
        ''' </summary>
        ''' <param name="pText"></param>
        Public Sub AddText(ByVal pText As MxDrawText)
            ' The new text's center is dropped perpendicularly onto StartLine. It is added only at
            ' the ends of the ordered points, as judged by OrderClass.IsMaxPt with tolerance 2.0.
            Dim curTextCenterPt = GraphicParameter.GetTextCenterPt(pText)
            Dim textCenterPtProject = GeometryMath.GetPedalPoint(curTextCenterPt, StartLine.StartPoint, StartLine.EndPoint)

            If BelneVia.Sort.OrderClass.IsMaxPt(textCenterPtProject, Me.orderListPt(Me.orderListPt.Count - 1), 2.0) Then
                Me.ListText.Add(pText)
                Me.orderListPt.Add(textCenterPtProject)
            ElseIf OrderClass.IsMaxPt(Me.orderListPt(0), textCenterPtProject, 2.0) Then
                ' Inserting at index 0 in both lists keeps them aligned; GetText(0) then returns
                ' this text rather than the constructor's.
                Me.ListText.Insert(0, pText)
                Me.orderListPt.Insert(0, textCenterPtProject)
            End If
        End Sub
        Public Property Width As Integer
        Public Property Height As Integer

        ''' <summary>
        ''' Index order follows the projection order along StartLine, and an index outside 0 to
        ''' Count - 1 throws.
        ''' </summary>
        Public Function GetText(ByVal index As Integer) As MxDrawText
            Return Me.ListText(index)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return ListText.Count
            End Get
        End Property

        Private pBox As Box.CxBox
        ''' <summary>
        ''' Unlike BeamDim.CxBox, this union of all text boxes is not scaled. Texts added after the
        ''' first read are not included.
        ''' </summary>
        Public ReadOnly Property CxBox As Box.CxBox Implements IGetCxBox.CxBox
            Get
                If pBox IsNot Nothing Then Return pBox
                pBox = New Box.CxBox
                For Each pText In ListText
                    Dim pts = pText.GetBoundingBox2
                    pBox.UnionBox(pts.Item(0), pts.Item(1))
                Next
                Return pBox
            End Get
        End Property
    End Class


    Public Class BoxBeamDim
        Inherits BoxItemArray(Of BeamDim)

        Public Sub New(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
            MyBase.New(minPt, maxPt)

        End Sub

        ''' <summary>
        ''' Resets the bounds, grows them to cover each beam's polyline box, then applies
        ''' ScaleBox(2). Every item must have EntiyPolyline set.
        ''' </summary>
        Public Overrides Sub InitMaxBouding()
            ReNew()

            For Each item As BeamDim In mList
                Dim pts = item.EntiyPolyline.GetBoundingBox2
                GetMaxBounding(pts.Item(0))
                GetMaxBounding(pts.Item(1))
            Next

            ScaleBox(2)
        End Sub

        Public Overrides Function Clone() As BeamDim
            Throw New NotImplementedException
        End Function
    End Class

    Public Class BoxBeamSituDim
        Inherits BoxItemArray(Of BeamSituDim)

        Public Sub New(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
            MyBase.New(minPt, maxPt)

        End Sub

        Public Overrides Sub InitMaxBouding()
            ReNew()

            ' Only each item's SizeText box counts here; its other stacked texts do not widen the
            ' bounds.
            For Each item As BeamSituDim In mList
                Dim pts = CType(item.SizeText, MxDrawText).GetBoundingBox2
                GetMaxBounding(pts.Item(0))
                GetMaxBounding(pts.Item(1))
            Next

            ScaleBox(2)
        End Sub

        Public Overrides Function Clone() As BeamSituDim
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>
    ''' 记录每排梁的信息(用于计算标注的时候，找到梁所在的箱子,得到所有的梁，生成尺寸线,去重复的类型)
    ''' </summary>
    Public Class BeamDimArray
        Public Sub New(ByVal minPt As MxDrawPoint, ByVal maxPt As MxDrawPoint)
            ' The region is split into cells of about 5000 units by CxBoxUtity.GetSplitBoxs2.
            Dim boxes = CxBoxUtity.GetSplitBoxs2(minPt, maxPt, 5000.0)
            ' GetLength minus one gives the last index in each dimension, which matches the
            ' inclusive For loops below.
            Dim rowNum = boxes.GetLength(0) - 1
            Dim colNum = boxes.GetLength(1) - 1
            ''每排梁的尺寸线集中标注
            Me.BoxSituDims = New BoxItemArrayArry(Of BeamSituDim)(rowNum, colNum)
            ''记录,每排梁,每个箱子,集中标注(也是一个尺寸线的生成) 排->列
            Me.BoxBeamDims = New BoxItemArrayArry(Of BeamDim)(rowNum, colNum)
            ''记录整体集中标注,所有的宽度
            For r As Integer = 0 To rowNum
                Dim textList As New List(Of MxDrawPoint)
                Dim leftNumList As New List(Of Integer)
                For c As Integer = 0 To colNum
                    Dim cxBox = boxes(r, c)
                    BoxBeamDims(r, c) = New BoxBeamDim(cxBox.mMinPt, cxBox.mMaxPt)
                    BoxSituDims(r, c) = New BoxBeamSituDim(cxBox.mMinPt, cxBox.mMaxPt)
                Next
            Next
            ' Called only after every cell has been assigned in the loop above.
            BoxSituDims.InitQuiklyBox()
            BoxBeamDims.InitQuiklyBox()
            ' Five default widths from 200 to 400 in steps of 50 are recorded before any
            ' AddSituDim call adds parsed widths.
            WidthArray.Add(200)
            WidthArray.Add(250)
            WidthArray.Add(300)
            WidthArray.Add(350)
            WidthArray.Add(400)
        End Sub

        ''' <summary>
        ''' Call after all situ dims have been added, so the cell bounds cover them.
        ''' </summary>
        Public Sub InitMaxSituDimBouding()
            Me.BoxSituDims.InitMaxBouding()

        End Sub

        Public Sub InitMaxBeamDimBouding()
            Me.BoxBeamDims.InitMaxBouding()
        End Sub

        ''' <summary>
        ''' Placement uses the polyline's bounding box. A beam that intersects no cell is dropped,
        ''' and one spanning several cells goes only to the first one found.
        ''' </summary>
        Public Sub AddBeamDim(ByVal pBeamDim As BeamDim)
            Dim polylinePts = pBeamDim.EntiyPolyline.GetBoundingBox2
            Dim findFirst = BoxBeamDims.OfInsertctFirst(polylinePts.Item(0), polylinePts.Item(1))
            If findFirst Is Nothing Then
                Exit Sub
            End If
            findFirst.Add(pBeamDim)
        End Sub


        ''' <summary>
        ''' 添加集中标注集中的文字
        ''' </summary>
        ''' <param name="pTextSize"></param>
        Public Sub AddSituDim(ByVal pTextSize As BeamSituDim)
            ' The width is recorded before the cell lookup, so it is kept even when the text lies
            ' outside the grid and the item itself is dropped.
            Me.WidthArray.Add(pTextSize.Width)

            Dim sizeTextPts = pTextSize.SizeText.GetBoundingBox2
            Dim findfirst = Me.BoxSituDims.OfInsertctFirst(sizeTextPts.Item(0), sizeTextPts.Item(1))
            If findfirst Is Nothing Then
                Exit Sub
            End If
            findfirst.Add(pTextSize)
        End Sub

        ''' <summary>
        ''' 得到所有的梁标注集中标注(不包括原位标注) AddSituDim
        ''' </summary>
        ''' <returns></returns>
        Public Function GetAllBeamSituDim() As List(Of BeamSituDim)
            ' Gathers items from the situ-dim cells only; beams added through AddBeamDim are not
            ' included.
            Return Me.BoxSituDims.GetAllItems
        End Function

        ''' <summary>
        ''' 集中标注数组
        ''' </summary>
        ''' <returns></returns>
        Public Property BoxBeamDims As BoxItemArrayArry(Of BeamDim)
        Public Property BoxSituDims As BoxItemArrayArry(Of BeamSituDim)
        Public Property WidthArray As New WidthArray


    End Class



End Class
