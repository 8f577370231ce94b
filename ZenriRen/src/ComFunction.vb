' Converts between CadLib graphics blocks and MxDraw entities and runs offset and overlap
' operations on them. ScanlPolyline and GetIntersectArea turn MxDraw entities into GraphicsBlock
' objects and let the graphics library do the work. GraphyObjToMxPolyline then brings the result
' back as a closed MxDraw polyline.
Imports CadLib
Imports GraphicsMathLib
''' <summary>
''' 公有函数
''' </summary>
Public Class ComFunction
    ''' <summary>
    ''' 根据点生成点
    ''' </summary>
    ''' <param name="pt">点</param>
    ''' <returns></returns>
    Public Shared Function NewMxPoint(pt As CadLib.PointDouble) As MxDrawXLib.MxDrawPoint
        ' Only X and Y are copied; the new point keeps its default Z.
        Dim mxPoint As New MxDrawXLib.MxDrawPoint
        mxPoint.x = pt.X
        mxPoint.y = pt.Y

        Return mxPoint
    End Function

    ''' <summary>
    ''' 膨胀或收缩多段线
    ''' </summary>
    ''' <param name="pl">多段线</param>
    ''' <param name="dist">距离</param>
    ''' <returns></returns>
    Public Shared Function ScanlPolyline(ByVal pl As MxDrawXLib.MxDrawPolyline, ByVal dist As Double) As MxDrawXLib.MxDrawPolyline
        ' Circles skip the block conversion and are scaled directly by the polyline utility.
        If RaldaZa.MxBase.MxMath.PolylineUtil.IsCircle(pl) Then
            Return RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(pl, dist)
        End If
        Dim objGrahy As CadLib.GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(pl)
        Dim objResult As GraphicsBlock = Nothing
        ' The sign of dist picks the direction and its magnitude the distance: dist = -2 passes 2
        ' with the flag True, dist = 2 passes 2 with the flag False.
        LayerObjectClass.GetExtenGraphy(objGrahy, Math.Abs(dist), objResult, dist < 0)
        Return GraphyObjToMxPolyline(objResult)
    End Function

    ''' <summary>
    ''' 将16.2 图形对象转为高版本
    ''' </summary>
    ''' <param name="objGrahy"></param>
    Public Shared Function GraphyObjToMxPolyline(objGrahy As GraphicsBlock) As MxDrawXLib.MxDrawPolyline
        ' A union is treated as a chain of segments; each item's first two points form one segment
        ' and the outline is rebuilt vertex by vertex.
        If TypeOf objGrahy Is UnionBlock Then
            '存在多条轮廓线
            Dim unionObj As UnionBlock = objGrahy
            Dim mxResultPolyline As New MxDrawXLib.MxDrawPolyline
            For Each item As PolyLineBlock In unionObj.data
                Dim pt1 As MxDrawXLib.MxDrawPoint = NewMxPoint(item.ps(0))
                Dim pt2 As MxDrawXLib.MxDrawPoint = NewMxPoint(item.ps(1))

                If mxResultPolyline.NumVerts = 0 Then
                    ' The first segment contributes only its end point; its start point is reached
                    ' through the closing edge set after the loop.
                    mxResultPolyline.AddVertexAt(pt2, 0, -1, -1)
                Else
                    Dim pt3 = mxResultPolyline.GetPointAt(mxResultPolyline.NumVerts - 1)
                    ' If the last vertex matches this segment's start, the chain continues and the
                    ' end point is added, otherwise the start point is added; segments
                    ' (0,0)-(10,0) then (10,0)-(10,5) give vertices (10,0) then (10,5).
                    If pt3.IsEqualTo(pt1, 2) Then
                        mxResultPolyline.AddVertexAt(pt2, 0, -1, -1)
                    Else
                        mxResultPolyline.AddVertexAt(pt1, 0, -1, -1)
                    End If
                End If
            Next
            mxResultPolyline.IsClosedStatus = True
            Return mxResultPolyline
        ElseIf TypeOf objGrahy Is PolyLineBlock Then
            Dim mxResultPolyline As New MxDrawXLib.MxDrawPolyline
            Dim ptTemp As New CadLib.PointDouble
            ' A single polyline block maps one-to-one: each point becomes a straight vertex in
            ' order.
            For Each ptTemp In DirectCast(objGrahy, PolyLineBlock).ps
                Dim pt1 As MxDrawXLib.MxDrawPoint = NewMxPoint(ptTemp)
                mxResultPolyline.AddVertexAt(pt1, 0, -1, -1)
            Next
            mxResultPolyline.IsClosedStatus = True
            Return mxResultPolyline
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetIntersectArea(mxEntity1 As MxDrawXLib.MxDrawEntity, mxEntity2 As MxDrawXLib.MxDrawEntity) As MxDrawXLib.MxDrawPolyline
        Dim objGrahy1 As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(mxEntity1)
        Dim objGrahy2 As GraphicsBlock = MXCadDrawClass.MXCadDrawClass.GetGraphyByEntity(mxEntity2)
        Dim overGrahy As GraphicsBlock() = Nothing

        OverlayClass.GetOverGraphy(PubModule.CadObj, objGrahy1, objGrahy2, overGrahy)
        ' Only the first overlap piece is converted; any further pieces are not returned.
        If overGrahy IsNot Nothing AndAlso overGrahy.Count > 0 Then
            Dim pl As MxDrawXLib.MxDrawPolyline = GraphyObjToMxPolyline(overGrahy(0))
            Return pl
        Else
            Return Nothing
        End If
    End Function

End Class
