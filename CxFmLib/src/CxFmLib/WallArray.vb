' WallArray keeps shear walls together with one short line per wall, drawn from the start of the
' wall's first edge to the closest point on its opposite edge, and registers each line in the box
' grid BoxCxLineArry. IsTrueBeamSpan searches that grid for a line parallel to a beam segment and
' close to it in length. Lines of removed or cleared walls stay in the grid, but they are kept in
' mRemovedLines and skipped. BrickWallHandle draws brick walls and their door and window holes: it
' creates a symbol, draws an instance, links the hole handles into the wall entity, sets closure
' and raises the add-end event. CopyEntityToFloorNum empties a target floor and then rebuilds the
' copied walls and holes there, rewriting their handles so the links between them still hold.
Imports BelneVia.Geometry
Imports BelneVia.Box
Imports RenraRio.XDbSymble
Imports RenraRio.XDbInstance
Imports RenraRio
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.Layer
Imports BelneVia
Imports CxFmCommon.MxCom

Namespace CxFmLib
    '剪力墙
    Public Class WallArray
        Implements Box.IADUS(Of Wall)

        ''' <summary>
        ''' Must be assigned before the first Add, which puts each wall's line into it; each box has
        ''' CxBox bounds and a list of lines.
        ''' </summary>
        Public Property BoxCxLineArry As BoxObjectArry

        Private mWallCol As New Collection
        Private Property mWallList As New List(Of Wall)
        ''' <summary>
        ''' Runs in parallel with mWallList, so index i of both lists always refers to the same
        ''' wall; Remove depends on this.
        ''' </summary>
        Private mWallLines As New List(Of CxLine)
        ''' <summary>
        ''' Lines listed here are still held by BoxCxLineArry, because nothing shown takes them out.
        ''' IsTrueBeamSpan skips them by reference, not by value.
        ''' </summary>
        Private mRemovedLines As New List(Of CxLine)

        Public Property WallLayerColor As New CalLayerColor

        Public Function Item(index As Integer) As Wall Implements IADUS(Of Wall).Item
            Return mWallList(index)
        End Function

        Public ReadOnly Property Count As Integer Implements IADUS(Of Wall).Count
            Get
                Return mWallList.Count
            End Get
        End Property


        ''' <summary>
        ''' With existing ids 1, 4 and 2 the new wall gets id 5, so gaps left by removals are never
        ''' reused.
        ''' </summary>
        Public Sub Add(arg As Wall) Implements IADUS(Of Wall).Add
            ' Ids start at 1 and follow the highest id in use.
            Dim newId As Integer = 0
            For Each w As Wall In mWallList
                If w.Id > newId Then newId = w.Id
            Next
            arg.Id = newId + 1
            WallLayerColor.AddLayerColor(arg.LayerColor)

            ' List1 and List2 must each have at least one element. The line runs across the wall's
            ' thickness from an edge start point to the opposite edge.
            Dim wallLine As MxDrawPoint = arg.List1(0).GetStarPt()
            Dim olineclosept As MxDrawPoint = arg.List2(0).GetLineAt(0).GetClosePt(wallLine, True)
            Dim wallBoxLine As CxLine = CxLine.CreateSC(wallLine, olineclosept)
            BoxCxLineArry.Add(wallBoxLine, True)

            mWallList.Add(arg)
            mWallLines.Add(wallBoxLine)
        End Sub

        ''' <summary>
        ''' The index must be valid in both parallel lists. The wall's line is recorded instead of
        ''' deleted, so later span checks ignore it.
        ''' </summary>
        Public Sub Remove(index As Integer) Implements IADUS(Of Wall).Remove
            mRemovedLines.Add(mWallLines(index))
            mWallLines.RemoveAt(index)
            mWallList.RemoveAt(index)
        End Sub

        ''' <summary>判断是否够梁成跨</summary>
        ''' <param name="pBox">包围框范围</param>
        ''' <param name="pt1">起点</param>
        ''' <param name="pt2">终点</param>
        ''' <param name="presion">精度</param>
        ''' <returns></returns>
        Public Function IsTrueBeamSpan(pBox As CxBox, pt1 As MxDrawPoint, pt2 As MxDrawPoint, Optional presion As Double = 200) As Boolean
            ' Each end is moved by -5 along the segment; the second call already uses the adjusted
            ' pt1.
            pt1 = GeometryMath.GetExtendPoint(pt2, pt1, -5)
            pt2 = GeometryMath.GetExtendPoint(pt1, pt2, -5)

            Dim angle As Double = GeometryMath.GetLineAngle(pt1, pt2)
            ' Only non-empty boxes whose bounds intersect pBox are searched. A single matching
            ' line ends the search with True.
            For i = 0 To BoxCxLineArry.Count - 1
                If BoxCxLineArry.GetBox(i).Count = 0 Then
                    Continue For
                End If

                Dim lineBox As BoxObject = BoxCxLineArry.GetBox(i)
                If GeometryMath.IsTwoRectangleIntersect2(lineBox.CxBox.mMinPt, lineBox.CxBox.mMaxPt, pBox.mMinPt, pBox.mMaxPt) Then
                    For j As Integer = 0 To lineBox.Count - 1
                        Dim boxLine As CxLine = lineBox.Item(j)
                        If mRemovedLines.Exists(Function(l) l Is boxLine) Then Continue For
                        ' Only lines at the same or the opposite angle count. Both beam ends are
                        ' then projected onto that line.
                        If GeometryMath.IsSameOrInverseAngle(angle, boxLine.Angle) Then
                            Dim tmpPt1 As MxDrawPoint = boxLine.GetClosePt(pt1, True)
                            Dim tmpPt2 As MxDrawPoint = boxLine.GetClosePt(pt2, True)

                            ' The result is the distance between the two points GetMaxLenTwoPoint
                            ' returns, minus the wall line's length. For a 300 long line and a
                            ' returned pair 400 apart, the result is 100, which is within the
                            ' default 200.
                            If GeometryMath.IsSegmentCoverSegment(tmpPt1, tmpPt2, boxLine.StartPt, boxLine.EndPt, False) Then
                                Dim points As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(tmpPt1, tmpPt2, boxLine.StartPt, boxLine.EndPt)
                                Dim length As Double = points.Item(0).DistanceTo(points.Item(1)) - boxLine.Distance()
                                If length <= presion Then
                                    Return True
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' No active wall line in the searched boxes met the angle, cover and length tests.
            Return False
        End Function

        ''' <summary>
        ''' All current lines become ignored in the grid. Because the list is now empty, the next
        ''' Add starts ids again at 1.
        ''' </summary>
        Public Sub Clear()
            mRemovedLines.AddRange(mWallLines)
            mWallLines.Clear()
            mWallList.Clear()
        End Sub

    End Class


    Public Class BrickWallHandle
        Inherits CxDrawHandle

        Private mSymbleCol As New Collection

        Sub New()
            ' Sets the component type used by the CxDrawHandle base for this handle.
            ComponentType = ComponentTypeDefine.BrickWall
        End Sub

        ''' <summary>绘制填充墙元素集合图元和窗洞图元</summary>
        ''' <param name="mxCadObj"></param>
        ''' <param name="pDrawData"></param>
        Public Overrides Sub Draw(mxCadObj As AxMxDrawX, pDrawData As DrawComponentInfo)
            Dim pParamClass = New InsParamBrickWall(pDrawData.FloorNum)

            DrawAimCadData(mxCadObj, pDrawData)     '绘制关联图层数据

            ' The where clause selects entities tagged with this floor number and the CxWall
            ' component type, and they are deleted before redrawing.
            If pDrawData.IsDeleteCpt = True Then
                Dim lsWhereSql As String =
                    "h87FKJWKD_Tag_Floor =" & pDrawData.FloorNum & " AND h87FKJWKD_Tag_ComponentType = '" & ComponentTypeDefine.CxWall & "'"
                MxDbOperation.DeleteEntitys(mxCadObj, lsWhereSql)
            End If

            ' mObjCol comes from the base class. Walls whose center polyline has GetLength2 of 50
            ' or less are not drawn.
            For Each brickWall As CxWall In mObjCol
                If brickWall.GetCenterPolyline.GetLength2 <= 50 Then
                    Continue For
                End If

                Dim pSymble As XSymbleBrickWall = PubModule.m_DbM.MxDraw.CreateXSymbleBreakWall(brickWall.WallDim.GetDefultName(), pDrawData.FloorNum, brickWall.Width)
                Dim pIns As XInstanceBrickWall = DrawXInstance.DrawBrickWall(pSymble, brickWall.GetCenterPolyline(), pParamClass)
                ' StructureType is copied onto the symbol only after an instance has been drawn.
                If pIns Is Nothing Then Continue For
                pSymble.StructureType = brickWall.WallDim.StructureType
            Next

            ' Closure is set once for the whole floor and component type, after every wall has
            ' been drawn.
            Dim closeSetter As New SetClose
            closeSetter.SubSetClose({pParamClass.FloorNum}.ToList(), pDrawData.ComponentType)

            Dim pTempEnts As List(Of MxDrawEntity) = Nothing
            MirrorData(pDrawData.DrawingId, pTempEnts)
        End Sub

        ''' <summary>
        ''' Only Door and Window holes get a symbol; holes of any other type are skipped. Each hole
        ''' is placed at the midpoint of Pt1 and Pt2 and hosted on hostId. The method returns
        ''' handles only for holes that were drawn, so the list can be empty.
        ''' </summary>
        Private Shared Function DrawDoorWindowHole(mxCadObj As AxMxDrawX, pWall As CxWall, hostId As Long, pParamClassMcd As InsParamDoorWindowHole) As List(Of String)
            ' 绘制窗洞,并生成关联
            Dim tmpHandls As New List(Of String)

            For Each mcdItem As Mcd In pWall.McdList
                Dim pMcdSymble As XSymbleDoorWindowHole = Nothing
                Select Case mcdItem.McdDim.Type
                    Case ComponentTypeDefine.Door
                        pMcdSymble = PubModule.m_DbM.MxDraw.CreateXSymbleDoor(mcdItem.McdDim.Text, mcdItem.McdDim.Width, mcdItem.McdDim.Height, pParamClassMcd.FloorNum)
                    Case ComponentTypeDefine.Window
                        pMcdSymble = PubModule.m_DbM.MxDraw.CreateXSymbleWindow(mcdItem.McdDim.Text, mcdItem.McdDim.Width, mcdItem.McdDim.Height, pParamClassMcd.FloorNum)
                End Select
                If pMcdSymble Is Nothing Then Continue For

                Dim insPt As MxDrawPoint = GeometryMath.GetCenterPoint(mcdItem.Pt1, mcdItem.Pt2)
                Dim pMcdIns As XInstanceDoorWindowHole = DrawXInstance.DrawDoorWindowHole(pMcdSymble, hostId, insPt, pParamClassMcd)
                If pMcdIns Is Nothing Then Continue For

                tmpHandls.Add(pMcdIns.GetHandle)
            Next

            Return tmpHandls
        End Function

        ''' <summary>绘制窗洞</summary>
        ''' <param name="mxCadObj"></param>
        ''' <param name="pWallEnt">墙实体</param>
        ''' <param name="pMcd">窗洞部件</param>
        ''' <param name="pParamClassMcd">窗洞N参数</param>
        Public Shared Sub DrawMcd(mxCadObj As AxMxDrawX, pWallEnt As MxDrawCustomEntity, pMcd As Mcd, pParamClassMcd As InsParamDoorWindowHole)
            '矫正窗洞和墙的位置
            If pWallEnt Is Nothing Then
                ' With no host given, a 200-wide brick wall is first drawn between the hole's two
                ' points so the hole has a wall to sit in.
                Dim pRoomWall As CxWall = CxWall.NewBrickWall(pMcd.Pt1, pMcd.Pt2, 200, 0)
                pWallEnt = DrawBrickWall(mxCadObj, pRoomWall, New InsParamBrickWall(pParamClassMcd.FloorNum))
            End If

            If pWallEnt Is Nothing Then Exit Sub

            '矫正
            Dim wallPol As MxDrawPoint() = XComponentParam.GetCurveComponentLocationPoints(pWallEnt)
            ' The wall's location needs at least two points. Its ends are replaced by the pair
            ' GetMaxLenTwoPoint picks from the hole's points and the wall's first two points.
            Dim wallPoints As MxDrawPoints = GeometryMath.GetMaxLenTwoPoint(pMcd.Pt1, pMcd.Pt2, wallPol(0), wallPol(1))

            XComponentParam.SetCurveComponentLocationPoints(pWallEnt, wallPoints.Item(0), wallPoints.Item(1))

            Dim pMcdSymble As XSymbleDoorWindowHole = Nothing
            Select Case pMcd.McdDim.Type
                Case ComponentTypeDefine.Window
                    pMcdSymble = PubModule.m_DbM.MxDraw.CreateXSymbleWindow(pMcd.McdDim.Text, pMcd.McdDim.Width, pMcd.McdDim.Height, pParamClassMcd.FloorNum)
                Case ComponentTypeDefine.Door
                    pMcdSymble = PubModule.m_DbM.MxDraw.CreateXSymbleDoor(pMcd.McdDim.Text, pMcd.McdDim.Width, pMcd.McdDim.Height, pParamClassMcd.FloorNum)
                ' Unlike DrawDoorWindowHole, a type other than Door or Window is drawn here as a
                ' window.
                Case Else
                    pMcdSymble = PubModule.m_DbM.MxDraw.CreateXSymbleWindow(pMcd.McdDim.Text, pMcd.McdDim.Width, pMcd.McdDim.Height, pParamClassMcd.FloorNum)
            End Select
            Dim insPt As MxDrawPoint = GeometryMath.GetCenterPoint(pMcd.Pt1, pMcd.Pt2)
            Dim pIns As XInstanceDoorWindowHole = DrawXInstance.DrawDoorWindowHole(pMcdSymble, pWallEnt.ObjectID, insPt, pParamClassMcd)
            If pIns Is Nothing Then Exit Sub

            ' Doors and windows share the WindowHeight property; a door receives DoorHeight.
            If pIns.ComponentTypeOutSide = ComponentTypeDefine.Window Then
                pIns.WindowHeight = pParamClassMcd.WindowHeight
            ElseIf pIns.ComponentTypeOutSide = ComponentTypeDefine.Door Then
                pIns.WindowHeight = pParamClassMcd.DoorHeight
            End If

            ' 下面是将窗洞部件跟墙部件建立关联
            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pParamClassMcd.GetCptLayer, True)
            ' Adds one handle to the wall's hole list, whereas DrawBrickWall replaces that list as
            ' a whole.
            XComponentParam.AddDoorWindowHoleInWall(pWallEnt, pIns.GetHandle)
        End Sub

        ''' <summary>
        ''' Returns Nothing when no wall instance could be drawn, and in that case no holes are
        ''' drawn. Otherwise the returned wall has its holes linked, has closure set and has had the
        ''' add-end event raised.
        ''' </summary>
        Public Shared Function DrawBrickWall(mxCadObj As AxMxDrawX, pCxWall As CxWall, pInsParamWall As InsParamBrickWall) As MxDrawEntity
            Dim pSymble As XSymbleBrickWall = PubModule.m_DbM.MxDraw.CreateXSymbleBreakWall(pCxWall.WallDim.GetDefultName(), pInsParamWall.FloorNum, pCxWall.Width)
            Dim pIns As XInstanceBrickWall = DrawXInstance.DrawBrickWall(pSymble, pCxWall.GetCenterPolyline(), pInsParamWall)
            If pIns Is Nothing Then Return Nothing
            pSymble.StructureType = pCxWall.WallDim.StructureType
            Dim pWallEnt As MxDrawEntity = pIns.GetEntity()

            ' 绘制窗洞,并生成关联
            Dim pParamClassMcd As New InsParamDoorWindowHole(pInsParamWall.FloorNum)

            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pParamClassMcd.GetCptLayer, True)
            Dim tmpHandls As List(Of String) = DrawDoorWindowHole(mxCadObj, pCxWall, pWallEnt.ObjectID, pParamClassMcd)
            ' An empty handle list leaves the wall's hole link unset.
            If tmpHandls Is Nothing OrElse tmpHandls.Count = 0 Then
            Else
                XComponentParam.SetDoorWindowHoleInWall(pWallEnt, tmpHandls.ToArray)
            End If

            LayerOperate.SetLayerVisible(PubModule.m_DbM.CptCadObj, pInsParamWall.GetCptLayer, True)
            ' 设置外框闭合
            Dim closeSetter As New SetClose
            closeSetter.SetCloseBrickWall(pWallEnt)

            ' 添加图元结束事件
            PubModule.m_DbM.RaiseAddInstanceEnd(mxCadObj, New RenraRio.CxEvent.AddInstanceEndEventArgs(pWallEnt))

            ' The caller, such as DrawMcd, uses this entity's ObjectID as the host for more holes.
            Return pWallEnt
        End Function

        ''' <summary>
        ''' Brick walls and holes already on the target floor are deleted first, so the copy
        ''' replaces the floor's content instead of merging with it.
        ''' </summary>
        Public Overrides Sub CopyEntityToFloorNum(mxCadObj As AxMxDrawX, param As CopyInfoParam)
            Dim pParamClass = New InsParamBrickWall(param.FloorId)

            PubModule.m_DbM.MxDraw.DeleteByComponentType(ComponentTypeDefine.BrickWall, param.FloorId)
            PubModule.m_DbM.MxDraw.DeleteByComponentType(ComponentTypeDefine.DoorWindowHole, param.FloorId)

            Dim pParamClassDWHole = New InsParamDoorWindowHole(param.FloorId)

            '根据用户选中的实体 获取到系统中所有的该类型实体集合 用集合中的第一个实体获取到构件对象 然后再复制
            Dim entDic As Collection = GetGroupByBlockName(mxCadObj, param.Datas)

            '根据每个窗洞是否有选中窗或者门来判断删除
            For Each entities In entDic
                ' Each group holds entities sharing one block name, read from the group's first
                ' entity, so a group must not be empty.
                Dim tmpWindowHandls As List(Of MxDrawEntity) = entities

                Dim blockName As String = XComponentParam.GetBlockName(mxCadObj, tmpWindowHandls(0).ObjectID)

                '添加空判断
                Dim newSymble As XSymble = PubModule.m_DbM.MxDraw.CopyByXSymble(PubModule.m_DbM.MxDraw.HandleToXSymble(blockName), param.FloorId)
                ' If the symbol cannot be copied to the target floor, the whole group is skipped.
                If newSymble Is Nothing Then
                    Continue For
                End If

                For Each tmpEnt As MxDrawEntity In tmpWindowHandls
                    ' Each copy goes on the target layer and has its ComponentTypeParam xdata
                    ' pointed at the new symbol's handle.
                    Dim newEnt As MxDrawEntity = tmpEnt.Copy
                    newEnt.Layer = pParamClass.GetCptLayer
                    newEnt.SetxDataString(CxCptData.ComponentTypeParam.name, 0, newSymble.GetHandle)

                    ' MaterialParam on a wall holds its hole handles separated by commas. A wall
                    ' without them is copied with no hole list set.
                    Dim strHostHandle As String = tmpEnt.GetxDataString2(CxCptData.MaterialParam.name, 0)
                    If strHostHandle Is Nothing OrElse strHostHandle = "" Then
                        Continue For
                    End If
                    Dim strHandles As String() = strHostHandle.Split(",")

                    Dim floorStrHandles As New List(Of String)
                    Dim newMcdentList As New HashSet(Of String)
                    ' A handle repeated in the list is handled once; for example, "A,B,A" copies A
                    ' and B only.
                    For Each tmpHandle In strHandles
                        '如果已赋值则不做操作
                        If newMcdentList.Contains(tmpHandle) = True Then
                            Continue For
                        Else
                            newMcdentList.Add(tmpHandle)
                        End If

                        Dim mcdEnt As MxDrawEntity = TryCast(mxCadObj.HandleToObject(tmpHandle), MxDrawEntity)
                        If mcdEnt Is Nothing Then
                            Continue For
                        End If

                        '判断构件实体是否删除 是否已经不是墙关联构件
                        If MxCustomMethod.IsErased(PubModule.m_DbM.CptCadObj, mcdEnt.ObjectID) Then
                            Continue For
                        End If

                        '判断构件实体是否删除 非构件实体
                        Dim mcdSymble As XSymble = PubModule.m_DbM.MxDraw.GetXSymbleByInsId(mcdEnt.ObjectID)
                        If mcdSymble Is Nothing Then
                            Continue For
                        End If

                        ' Each copied hole gets its own symbol copy on the target floor.
                        Dim newMcdSymble As XSymble = PubModule.m_DbM.MxDraw.CopyByXSymble(mcdSymble, param.FloorId)
                        If newMcdSymble Is Nothing Then
                            Continue For
                        End If
                        Dim newMcdEnt As MxDrawEntity = mcdEnt.Copy
                        XComponentParam.SetBlockName(newMcdEnt, newMcdSymble.GetHandle)
                        newMcdEnt.Layer = pParamClassDWHole.GetCptLayer

                        ' The new hole's MaterialParam names the new wall, so the link runs both
                        ' ways: the wall lists its holes and each hole names its host.
                        newMcdEnt.SetxDataString(MaterialParam.name, 0, newEnt.handle)
                        floorStrHandles.Add(newMcdEnt.handle)
                        newMcdEnt.AssertWriteEnabled()
                    Next

                    ' The new wall's hole list holds only the holes copied in this loop; for
                    ' example, if one of three listed handles is erased, two remain.
                    XComponentParam.SetDoorWindowHoleInWall(newEnt, floorStrHandles.ToArray)

                Next

            Next

        End Sub

    End Class

End Namespace
