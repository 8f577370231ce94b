' Geometry helpers for MxDraw entities and the control. They turn an arc into a two-vertex
' polyline with a bulge, export the layout to a DWG file through a named control command, scale a
' set of entities by passing them through a temporary block reference that is then exploded, and
' rescale a block reference while re-placing its first attribute. The methods share no state and
' each works only on the arguments passed in.
Imports RaldaZa.MxBase.Layer.LayerOperate
Imports RaldaZa.MxBase.Layer

Namespace MxGraphic
Public Class Transfer
    ''' <summary>
    ''' 将圆弧实体Arc转为多段线Polyline
    ''' </summary>
    ''' <param name="arcEntity">待转换的圆弧</param>
    ''' <returns>返回线段的结果</returns>
    Public Overloads Shared Function ConvertArcToPolyline(ByVal arcEntity As MxDrawXLib.MxDrawArc) As MxDrawXLib.MxDrawPolyline
        Dim CadPolyline As MxDrawXLib.MxDrawPolyline = New MxDrawXLib.MxDrawPolyline
        Dim ArcLen As Double = arcEntity.GetLength2()
        ' Bulge is tan(θ/4), where θ = length/radius is the included angle. For a half circle of
        ' radius 10, the length is 10π, θ = π, and the bulge is tan(π/4) = 1.
        Dim bulge As Double = Math.Tan(ArcLen / arcEntity.Radius / 4)
        CadPolyline.AddVertexAt(arcEntity.GetStartPoint(), bulge, -1, -1)
        CadPolyline.AddVertexAt(arcEntity.GetEndPoint(), 0, -1, -1)

        ' *******************************************************************
        ' *检查中间点是否正确，一般是正确的。
        ' *不正确时将凸度取反。
        ' *******************************************************************
        Dim pt As MxDrawXLib.MxDrawPoint = arcEntity.GetPointAtDist2(ArcLen / 2)
        Dim pt2 As MxDrawXLib.MxDrawPoint = CadPolyline.GetClosestPointTo2(pt, False)
        ' If the polyline passes more than 1 drawing unit from the arc's midpoint, it bends the
        ' wrong way, so the first segment's bulge sign is reversed.
        If pt2.DistanceTo(pt) > 1 Then
            CadPolyline.SetBulgeAt(0, -bulge)
        End If
        Return CadPolyline
    End Function
    ''' <summary>
    ''' 输出布局为DWG
    ''' </summary>
    ''' <param name="cadObj">CAD控件</param>
    ''' <param name="exportPath">输出的文件全路径</param>
    ''' <returns>输出成功或失败</returns>
    Public Shared Function LayoutToDwg(cadObj As AxMxDrawXLib.AxMxDrawX, exportPath As String) As Boolean
        ' A missing target directory returns False before the control is asked to export.
        If IO.Directory.Exists(IO.Path.GetDirectoryName(exportPath)) Then
            Dim redbuf As MxDrawXLib.MxDrawResbuf = cadObj.Call("ExApp_ExportLayoutToDWG", exportPath)
            If redbuf.AtString(0) = "Ok" Then
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 按照比例对实体数组进行缩放
    ''' </summary>
    ''' <param name="entityObjs">实体数组</param>
    ''' <param name="basePoint">基本点，按此点进行缩放</param>
    ''' <param name="scaleFactor">缩放比例</param>
    ''' <returns>成功或失败</returns>
    Public Shared Function ScaleEntity(entityObjs As MxDrawXLib.MxDrawEntity(), basePoint As MxDrawXLib.MxDrawPoint,
                                       scaleFactor As MxDrawXLib.MxDrawScale3d) As Boolean

        Dim tableBlock As MxDrawXLib.MxDrawBlockTableRecord = Nothing

        Try
            ' All entities go into one new block record taken from the first entity's database. An
            ' empty array throws at index 0, which is caught, and False is returned with nothing
            ' to erase.
            tableBlock = entityObjs(0).Database.GetBlockTable.Add("A01Test")

            For Each ent In entityObjs

                ' Circles are added to the block through AddEllipse, built from their centre and
                ' radius. Every other entity is added with AddEntityEx.
                If TypeOf ent Is MxDrawXLib.MxDrawCircle Then
                    Dim circlObj As MxDrawXLib.MxDrawCircle = CType(ent, MxDrawXLib.MxDrawCircle)

                    If scaleFactor.sx > scaleFactor.sy Then
                        tableBlock.AddEllipse(circlObj.Center.x, circlObj.Center.y, circlObj.Radius, 0, 1)
                    Else
                        tableBlock.AddEllipse(circlObj.Center.x, circlObj.Center.y, circlObj.Radius, 0, 1)
                    End If

                Else
                    tableBlock.AddEntityEx(ent)
                End If


            Next

            ' Origin and insertion point are both basePoint, so scaling the reference keeps
            ' basePoint fixed.
            tableBlock.Origin = basePoint

            Dim blockRefer As MxDrawXLib.MxDrawBlockReference = CType(tableBlock.Database.CurrentSpace(), MxDrawXLib.MxDrawBlockTableRecord).InsertBlock(basePoint.x, basePoint.y, tableBlock.Name, 1, 0)
            blockRefer.ScaleFactors = scaleFactor

            ' Exploding the scaled reference leaves separate scaled entities in the current space.
            blockRefer.Explode()
            ' The originals are erased only once the scaled pieces exist. The catch block erases
            ' only the temporary block.
            For Each ent In entityObjs
                ent.Erase()
            Next
            tableBlock.Erase()
            blockRefer.Erase()

            Return True
        Catch ex As Exception
            If tableBlock IsNot Nothing Then tableBlock.Erase()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 缩放圆块
    ''' </summary>
    ''' <param name="block">要处理的圆块</param>
    ''' <param name="x">X缩放比例,为-1则不缩放</param>
    ''' <param name="y">Y缩放比例,为-1则不缩放</param>
    Public Shared Sub ScaleBlock(block As MxDrawXLib.MxDrawBlockReference, Optional x As Double = -1, Optional y As Double = -1)
        Dim scale As MxDrawXLib.MxDrawScale3d = New MxDrawXLib.MxDrawScale3d
        scale.sx = x
        scale.sy = y

        ' -1 means keep the current factor for that axis. With current factors (1, 3) and x=2,
        ' y=-1, the new factors are (2, 3).
        If x = -1 Then
            scale.sx = block.ScaleFactors.sx
        End If

        If y = -1 Then
            scale.sy = block.ScaleFactors.sy
        End If

        block.ScaleFactors = scale
        ' The bounding box is read after the new scale is applied, and its second point becomes
        ' the first attribute's alignment point.
        Dim rect As MxDrawXLib.MxDrawPoints = block.GetBoundingBox2()

        If block.AttributeCount > 0 Then
            block.AttributeItem(0).AlignmentPoint = rect.Item(1)
        End If

        block.AssertWriteEnabled()
    End Sub

End Class
End Namespace
