' Collects column, isolated-foundation and core-wall outlines from drawing polylines into one
' spatial Box.BoxManager and answers queries on them by support type. Each Draw method wraps a
' polyline in a SupportBase subtype, reads its instance handle from xdata and adds it to the
' shared manager. Queries filter by the given System.Type, either over all entries or along a line
' segment. A segment query applies a bounding-box filter first, then an exact intersection or
' containment test. The Draw calls must run before queries for those supports to be found.
Imports BelneVia
Imports BelneVia.Box
Imports BelneVia.Geometry

Namespace CxFmLib

    Public Class RecoSupportManager


        ''' <summary>
        ''' The layer names default to constants and are not read inside this class.
        ''' </summary>
        Public Property PoleLayer As String = 柱子层名
        Public Property DLJCLayer As String = 独立基础层名
        Public Property CoreWallLayer As String = 剪力墙边缘构件层名
        ''' <summary>
        ''' Shared by all three Draw methods; queries tell the entries apart only by their type.
        ''' </summary>
        Public mMgrPoleSupport As Box.BoxManager
        ''' <summary>
        ''' Factor that enlarges column outlines in DrawColumn; other supports are not scaled here.
        ''' </summary>
        Public Property Scale As Double = 10
        Public Sub New(ByVal minPt As MxDrawXLib.MxDrawPoint, ByVal maxPt As MxDrawXLib.MxDrawPoint)
            Dim mBoxArry As Box.CxBox(,) = Box.CxBoxUtity.GetSplitBoxs3(minPt, maxPt, 5000)
            mMgrPoleSupport = New Box.BoxManager(mBoxArry)
        End Sub
        ''' <summary>
        ''' 绘制柱子
        ''' </summary>
        ''' <param name="poleCol"></param>
        ''' <remarks></remarks>
        Public Sub DrawColumn(ByVal poleCol As Microsoft.VisualBasic.Collection)
            ' A Nothing collection is a no-op. Each item must be an MxDrawPolyline, or the For
            ' Each conversion fails.
            If poleCol Is Nothing Then
                Exit Sub
            End If
            For Each pl As MxDrawXLib.MxDrawPolyline In poleCol
                Dim mCxPole As New SupportColumn(pl)
                ' The outline becomes the polyline that ScalePolyline returns for Scale (10 by
                ' default), so later intersection tests see the enlarged column.
                mCxPole.EageLine = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(pl, Me.Scale) '通过放大进行位置
                ' The handle is xdata string 0 under the 柱对象ID标识 key, and foundations and core
                ' walls read the same key.
                mCxPole.InstanceHandle = pl.GetxDataString2(柱对象ID标识, 0)
                Me.mMgrPoleSupport.Add(mCxPole)
            Next
        End Sub
        ''' <summary>
        ''' 绘制独立基础
        ''' </summary>
        ''' <param name="dljcCol"></param>
        ''' <remarks></remarks>
        Public Sub DrawIndependentFoundation(ByVal dljcCol As Microsoft.VisualBasic.Collection)
            If (dljcCol Is Nothing) Then
                Exit Sub
            End If
            For Each pl As MxDrawXLib.MxDrawPolyline In dljcCol
                ' Unlike in DrawColumn, EageLine is not reassigned here, so the foundation keeps
                ' whatever outline SupportIF holds after construction.
                Dim mCxPole As New SupportIF(pl)
                mCxPole.InstanceHandle = pl.GetxDataString2(柱对象ID标识, 0) ' 独立基础ID
                Me.mMgrPoleSupport.Add(mCxPole)
            Next
        End Sub
        ''' <summary>
        ''' 绘制核心筒
        ''' </summary>
        ''' <param name="dljcCol">核心筒</param>
        ''' <remarks></remarks>
        Public Sub DrawCoreWall(ByVal dljcCol As Microsoft.VisualBasic.Collection)
            If (dljcCol Is Nothing) Then
                Exit Sub
            End If
            For Each pl As MxDrawXLib.MxDrawPolyline In dljcCol
                Dim mCxPole As New SupportCoreWall(pl)
                mCxPole.InstanceHandle = pl.GetxDataString2(柱对象ID标识, 0)
                Me.mMgrPoleSupport.Add(mCxPole)
            Next
        End Sub
        ''' <summary>
        ''' 获取指定类型边框
        ''' </summary>
        ''' <param name="type"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllSupport(ByVal type As System.Type) As List(Of SupportBase)
            ' The manager does the type filtering; the loop only converts each entry to
            ' SupportBase.
            Dim list = Me.mMgrPoleSupport.GetAll(type)
            Dim listRe As New List(Of SupportBase)
            For Each sp As SupportBase In list
                listRe.Add(sp)
            Next
            Return listRe
        End Function
        ''' <summary>
        ''' 获取相交边框
        ''' </summary>
        ''' <param name="spt"></param>
        ''' <param name="ept"></param>
        ''' <param name="type"></param>
        ''' <remarks></remarks>
        Public Function GetSupportByInsectLine(ByVal spt As MxDrawXLib.MxDrawPoint, ByVal ept As MxDrawXLib.MxDrawPoint, ByVal type As System.Type) As List(Of SupportBase)
            Dim mxline As New MxDrawXLib.MxDrawLine

            mxline.StartPoint = spt
            mxline.EndPoint = ept
            Dim endStartDis As Double = 0
            ' The segment's bounding box gives the coarse candidate set from the grid before the
            ' exact tests.
            Dim bounding = mxline.GetBoundingBox2
            Dim GetAll = Me.mMgrPoleSupport.FiltleByBox(bounding.Item(0), bounding.Item(1), type)
            Dim returnList As New List(Of SupportBase)
            For Each sp As SupportBase In GetAll
                Dim Eagl As MxDrawXLib.MxDrawPolyline = sp.EageLine
                '相交进行一种操作
                If RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(Eagl, mxline, MxDrawXLib.MCAD_McExtendOption.mcExtendNone, Nothing) Then
                    returnList.Add(sp)
                    ' 如果类型相同的
                ElseIf (type.Name = 独立基础NAME OrElse type.Name = 剪力墙构件NAME) AndAlso RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(mxline.StartPoint, sp.EageLine, 1) _
                AndAlso RaldaZa.MxBase.MxMath.PolylineUtil.IsPointInPolygon2(mxline.EndPoint, sp.EageLine, 1) Then
                    returnList.Add(sp)
                End If
            Next
            Return returnList
        End Function
        Public Function GetEageByInsectLine(ByVal spt As MxDrawXLib.MxDrawPoint, ByVal ept As MxDrawXLib.MxDrawPoint, ByVal type As System.Type) As List(Of MxDrawXLib.MxDrawPolyline)
            ' Same selection as GetSupportByInsectLine, but only the outlines are returned, which
            ' for columns are the scaled ones.
            Dim list = GetSupportByInsectLine(spt, ept, type)
            Dim returnList As New List(Of MxDrawXLib.MxDrawPolyline)
            For Each sp In list
                returnList.Add(sp.EageLine)
            Next
            Return returnList
        End Function
        ''' <summary>
        ''' 获取所有边缘线
        ''' </summary>
        ''' <param name="type"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllEage(ByVal type As System.Type) As List(Of MxDrawXLib.MxDrawPolyline)
            ' Outlines of all supports of the given type, with no geometric filtering.
            Dim list = Me.mMgrPoleSupport.GetAll(type)
            Dim listRe As New List(Of MxDrawXLib.MxDrawPolyline)
            For Each sp As SupportBase In list
                listRe.Add(sp.EageLine)
            Next
            Return listRe
        End Function
    End Class
End Namespace
