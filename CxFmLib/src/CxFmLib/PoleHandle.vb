' Turns recognised poles into column instances in the CAD drawing, each placed from a column
' symbol that is matched to, or created from, the pole's outline; it also copies placed poles to
' another floor. Draw and the shared DrawPole both load the floor's existing symbols into mMgrSy
' through InitXSymble before calling DrawInsColumn. DrawInsColumn sends named poles to
' NewInstanceByPole and unnamed ones to NewNoNameInstanceByPole, then writes error flags onto the
' new entity. Draw next runs CheckPointComponent on each placed instance to erase overlapping
' duplicates, drops erased poles from mObjCol and mirrors the result. mMgrSy is shared by all
' these calls, so it must be initialised for the right floor before any instance is drawn.
Namespace CxFmLib
    Public Class PoleHandle
        Inherits CxFmLib.CxDrawHandle

        ''' <summary>
        ''' Symbol registry for one floor. InitXSymble fills it, and both instance builders search
        ''' it and add to it; a new handle, such as the one DrawPole creates, has nothing loaded
        ''' until InitXSymble runs.
        ''' </summary>
        Private mMgrSy As New CxFmLib.SymbleRecoMgr

        Public Sub New()
            MyBase.New()
            ComponentType = BuildPLAN_TYPE.BUILDPLAN_STRUCT_POLE
        End Sub

        ''' <summary>
        ''' Poles must be added here before Draw, which iterates and prunes mObjCol.
        ''' </summary>
        Public Sub AddPole(ByVal pole As Pole)
            MyBase.mObjCol.Add(pole)
        End Sub

        ''' <summary>
        ''' Loads the floor's existing pole symbols and a default symbol name into mMgrSy;
        ''' isDelSymle is passed through unchanged to InitData.
        ''' </summary>
        Private Sub InitXSymble(ByVal floor As Integer, ByVal isDelSymle As Boolean)
            '提取符号化数据
            Dim listXsyColumn As List(Of RenraRio.XDbSymble.XSymble)
            listXsyColumn = m_DbM.MxDraw.GetXSymbleOfType(BuildPLAN_TYPE.BUILDPLAN_STRUCT_POLE, floor)
            Dim defsyName As String
            ' The default name comes from the project setting only when cap validation is switched
            ' on; otherwise the fixed name is used.
            If m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.PROJECT_IS_CAP_VALIDATE).AsBoolean Then
                defsyName = m_DbM.ProjectDefaultDb.Parameter(RenraRio.DB.BuildParameter.PROJECT_SELF_CALC_CAP).AsString
            Else
                defsyName = "KZ250.2503"
            End If

            '初始化符号化管理类
            mMgrSy.InitData(listXsyColumn, defsyName, isDelSymle)
        End Sub

        Public Overrides Sub Draw(mxCadObj As AxMxDrawXLib.AxMxDrawX, pDrawData As DrawComponentInfo)
            ' DrawAimCadData runs before the symbols are loaded; every pole below then shares the
            ' same mMgrSy state and the same paramCol.
            DrawAimCadData(mxCadObj, pDrawData)
            '初始化符号化数据
            InitXSymble(pDrawData.FloorNum, pDrawData.IsDeleteCpt)
            Dim paramCol As New RenraRio.XDbInstance.InsParamColumn(pDrawData.FloorNum)
            For Each item As Pole In mObjCol
                Dim rsult As ResultDrawPointComponent = DrawInsColumn(item, paramCol, False)
                ' Nothing means the pole's name mode was not handled or no instance could be
                ' placed, so nothing is recorded for it.
                If rsult Is Nothing Then Continue For
                RecoResult.AddIns(rsult.Instanse)
                Dim entTemp As MxDrawXLib.MxDrawEntity = rsult.Instanse.GetEntity
                ' Overlaps are checked right after each placement, so a later pole can erase an
                ' instance placed earlier in this loop; the Boolean result is not used here.
                CheckPointComponent(entTemp, paramCol.FloorNum)
            Next

            ' mObjCol is indexed from 1, and i only advances when nothing is removed. Example: for
            ' [A erased, B], A is removed at i=1, B shifts into slot 1 and is checked next.
            Dim i As Integer = 1
            While i <= mObjCol.Count
                Dim curPole As Pole = mObjCol.Item(i)
                If curPole.IsErased Then
                    mObjCol.Remove(i)
                Else
                    i = i + 1
                End If
            End While

            '镜像重复图元
            MirrorData(pDrawData.DrawingId, Nothing)
        End Sub

        ''' <summary>
        ''' Builds one instance and stamps its error flags. A result is returned only when it
        ''' carries an instance, or when it has no instance but asks for a retry, which DrawPole
        ''' handles.
        ''' </summary>
        Private Function DrawInsColumn(ByVal pPole As Pole, ByVal pParamClass As RenraRio.XDbInstance.InsParamColumn, ByVal IsUpdata As Boolean) As ResultDrawPointComponent
            Dim resPtDrawPt As ResultDrawPointComponent = Nothing
            ' Name modes other than these three leave resPtDrawPt as Nothing, so the pole is
            ' skipped.
            Select Case pPole.PoleDim.NameMode
                Case DorroVio.BeamInfo.ENameMode.NullName
                    resPtDrawPt = NewInstanceByPole(pPole, pParamClass, IsUpdata)
                Case DorroVio.BeamInfo.ENameMode.NoNameH  '支持无名称识别
                    resPtDrawPt = NewNoNameInstanceByPole(pPole, pParamClass)
                    ' Clearing first means only this mode's flag, plus any conflict flag added
                    ' below, ends up on the entity.
                    pPole.Err.Clear()
                    pPole.Err.Add(RenraRio.DB.CptErrorType.POINT_DIM_NO_NAME_H)
                Case DorroVio.BeamInfo.ENameMode.PingMianLeak
                    resPtDrawPt = NewInstanceByPole(pPole, pParamClass, IsUpdata)
                    pPole.Err.Clear()
                    pPole.Err.Add(RenraRio.DB.CptErrorType.POINT_DIM_PINGMIAN_LEAK)
            End Select
            If resPtDrawPt Is Nothing Then
                Return Nothing
            ElseIf resPtDrawPt.Instanse Is Nothing Then
                If resPtDrawPt.IsRetry Then Return resPtDrawPt
                Return Nothing
            End If

            Dim ent As MxDrawXLib.MxDrawEntity = resPtDrawPt.Instanse.GetEntity
            ' MappingSymbleNoMappingGraphy is the case where the name matched an existing symbol
            ' but the shape did not, so the instance is flagged as conflicting.
            If resPtDrawPt.MappingSymble = EMappingSymble.MappingSymbleNoMappingGraphy Then pPole.Err.Add(RenraRio.DB.CptErrorType.CONFLICT_INS_AND_SYMBLE)
            If Not pPole.Err.IsNothing Then
                RenraRio.DB.CptErrorTypeUtil.SetError(ent, pPole.Err.GetErrors)
            End If
            Return resPtDrawPt
        End Function

        ''' <summary>
        ''' Removes overlapping pole instances around inEntPole. It returns True only when it erases
        ''' one entity and stops. When inEntPole has a name it erases every overlapping neighbour
        ''' and still returns False.
        ''' </summary>
        Public Function CheckPointComponent(ByRef inEntPole As MxDrawXLib.MxDrawEntity, ByVal floorNum As Integer, Optional ByVal isForceDel As Boolean = False) As Boolean
            ' Pole instances for a floor live on a layer named by the floor number followed
            ' directly by BUILDPLAN_STRUCT_POLE as text.
            Dim layerName As String = "" & floorNum & BuildPLAN_TYPE.BUILDPLAN_STRUCT_POLE

            Dim pline2 As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetComponentProfle(m_DbM.CptCadObj, inEntPole)
            ' An outline whose first segment has a bulge, such as a round column, is replaced by
            ' its bounding-box rectangle so the polygon tests below work on straight edges.
            If pline2.GetBulgeAt(0) <> 0 Then
                Dim box2 As MxDrawXLib.MxDrawPoints = pline2.GetBoundingBox2
                pline2 = (New BelneVia.Box.CxBox(box2(0), box2(1))).ToPolyline
            End If
            ' pline3, the result of ScalePolyline with 5, is the search area for both the point
            ' filter and the overlap tests.
            Dim pline3 = RaldaZa.MxBase.MxMath.PolylineUtil.ScalePolyline(pline2, 5)

            Dim filterPtCol As MxDrawXLib.MxDrawPoints = RaldaZa.MxBase.MxMath.PolylineUtil.ToPoints(pline3)
            Dim Ents As List(Of MxDrawXLib.MxDrawEntity) = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetEntityOfPs(filterPtCol, layerName, "AcDbPolyline", True, False)
            If Ents Is Nothing Then Return False
            ' A single hit is treated as having no neighbour to compare against.
            If Ents.Count = 1 Then Return False

            Dim IsError1 As Boolean = RenraRio.DB.CptErrorTypeUtil.HasError(inEntPole, RenraRio.DB.CptErrorType.POINT_DIM_NO_NAME_H)
            For Each entTemp As MxDrawXLib.MxDrawEntity In Ents
                If entTemp.ObjectID = inEntPole.ObjectID Then Continue For

                ' With isForceDel, the first other polyline found is erased without any overlap
                ' test.
                If isForceDel Then
                    Me.RecoResult.Remove(entTemp.ObjectID)
                    entTemp.Erase()
                    Return True
                End If

                Dim pline1 As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetComponentProfle(m_DbM.CptCadObj, entTemp)
                If pline1.GetBulgeAt(0) <> 0 Then
                    Dim box1 As MxDrawXLib.MxDrawPoints = pline1.GetBoundingBox2
                    pline1 = (New BelneVia.Box.CxBox(box1(0), box1(1))).ToPolyline
                End If

                Dim soureJiao As MxDrawXLib.MxDrawPoints = Nothing
                ' A neighbour counts as overlapping if it crosses the search area, lies inside it,
                ' or contains the pole's unscaled outline.
                If Not (RaldaZa.MxBase.MxMath.GeometryMath.IsEntityInserct(pline3, pline1, MxDrawXLib.MCAD_McExtendOption.mcExtendNone, soureJiao) OrElse RaldaZa.MxBase.MxMath.PolylineUtil.IsContains(pline3, pline1) OrElse RaldaZa.MxBase.MxMath.PolylineUtil.IsContains(pline1, pline2)) Then
                    Continue For
                End If

                Dim IsError2 As Boolean = RenraRio.DB.CptErrorTypeUtil.HasError(entTemp, RenraRio.DB.CptErrorType.POINT_DIM_NO_NAME_H)
                ' The unnamed instance loses. If inEntPole has no name and the neighbour has one,
                ' inEntPole is erased. If both lack names, the neighbour goes. If inEntPole has a
                ' name, each overlapping neighbour is erased and the loop goes on.
                If IsError1 Then
                    If Not IsError2 Then
                        Me.RecoResult.Remove(inEntPole.ObjectID)
                        inEntPole.Erase()
                        Return True
                    Else
                        Me.RecoResult.Remove(entTemp.ObjectID)
                        entTemp.Erase()
                        Return True
                    End If
                Else
                    Me.RecoResult.Remove(entTemp.ObjectID)
                    entTemp.Erase()
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Places a named pole. Circles always get a symbol built from their radius. Other outlines
        ''' are matched by GetAreaGraphyInfo, which fills in the mapping kind, insert point,
        ''' rotation, mirror flag and matched symbol on resPtDrawPt.
        ''' </summary>
        Private Function NewInstanceByPole(ByVal pPole As Pole, ByVal pDrawData As RenraRio.XDbInstance.InsParamColumn, ByVal IsUpdata As Boolean) As ResultDrawPointComponent
            Dim insCol As RenraRio.XDbInstance.XInstanceColumn = Nothing
            Dim resPtDrawPt As New ResultDrawPointComponent
            If TypeOf pPole.Geometry Is BelneVia.Geometry.CxCircle Then
                Dim circle As BelneVia.Geometry.CxCircle = pPole.Geometry
                Dim symbleName As String = pPole.PoleDim.Name
                ' CInt rounds the radius to a whole number, so radii of 249.6 and 250.4 both give
                ' a 250 symbol.
                Dim symble As RenraRio.XDbSymble.XSymbleColunmCircle = m_DbM.MxDraw.CreateXSymbleCircleColunm(symbleName, pDrawData.FloorNum, CInt(circle.Radius), False)
                ' The symbol is registered only once per name, so later poles with this name can
                ' find it.
                If Not Me.mMgrSy.Contains(symble.Name) Then Me.mMgrSy.AddXSymble(symble)
                insCol = RenraRio.DrawXInstance.DrawColunm(symble, circle.InsertPt, 0, False, pDrawData)
                resPtDrawPt.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
            Else
                Dim PoleJiaolPort As MxDrawXLib.MxDrawPolyline = pPole.Geometry.mEntity
                ' If no match information is returned, insCol stays Nothing and the caller gets a
                ' result without an instance.
                If mMgrSy.GetAreaGraphyInfo(PoleJiaolPort, pPole.PoleDim.Name, resPtDrawPt) Then
                    Select Case resPtDrawPt.MappingSymble
                        ' No symbol with this name exists yet, so one is created from the outline.
                        ' The lookup is repeated so the placement is measured against the new
                        ' symbol.
                        Case EMappingSymble.NoMappingSymbleGraphy
                            If TypeOf pPole.Geometry Is BelneVia.Geometry.CxRect Then
                                Dim geo As BelneVia.Geometry.CxRect = pPole.Geometry
                                Dim PoleJiaoSy As RenraRio.XDbSymble.XSymbleColunmRect = m_DbM.MxDraw.CreateXSymbleRectColunm(
                                pPole.PoleDim.Name, pDrawData.FloorNum, CInt(geo.Width), CInt(geo.Length), False)
                                Me.mMgrSy.AddXSymble(PoleJiaoSy)
                                If Not mMgrSy.GetAreaGraphyInfo(PoleJiaolPort, pPole.PoleDim.Name, resPtDrawPt) Then Return Nothing
                                insCol = RenraRio.DrawXInstance.DrawColunm(PoleJiaoSy, resPtDrawPt.InsertPt, resPtDrawPt.GetRotateAngle, resPtDrawPt.IsMirror, pDrawData)
                                PoleJiaoSy.IsRecoNew = True

                            ElseIf TypeOf pPole.Geometry Is BelneVia.Geometry.CxSpecial Then
                                Dim geo As BelneVia.Geometry.CxSpecial = pPole.Geometry
                                Dim PoleJiaoSy As RenraRio.XDbSymble.XSymbleColunmSpecial = m_DbM.MxDraw.CreateXSymbleSpecialColunm(
                                resPtDrawPt.Name, pDrawData.FloorNum, resPtDrawPt.Obj, False)
                                Me.mMgrSy.AddXSymble(PoleJiaoSy)
                                If Not mMgrSy.GetAreaGraphyInfo(PoleJiaolPort, pPole.PoleDim.Name, resPtDrawPt) Then Return Nothing
                                ' Special shapes are always placed without a mirror.
                                insCol = RenraRio.DrawXInstance.DrawColunm(PoleJiaoSy, resPtDrawPt.InsertPt, resPtDrawPt.GetRotateAngle, False, pDrawData)
                                PoleJiaoSy.IsRecoNew = True
                            End If
                        Case EMappingSymble.MappingSymbleNoMappingGraphy
                            ' In update mode the user decides; IsIgnore suppresses the dialog, and
                            ' IsYes is read either way.
                            If IsUpdata Then
                                If Not m_UiM.DrawParam.IsIgnore Then
                                    Dim dlg As New Tip
                                    dlg.Label1.Text = "检测到矩形Pt有修改的情况，请确认操作"
                                    dlg.ShowDialog()
                                End If
                                If m_UiM.DrawParam.IsYes Then
                                    ' Deleting the conflicting symbol leaves no instance and sets
                                    ' IsRetry, so DrawPole reloads the symbols and builds again.
                                    m_DbM.MxDraw.DeleteByXSymble(resPtDrawPt.XSymble, True)
                                    resPtDrawPt.IsRetry = True
                                Else
                                    insCol = RenraRio.DrawXInstance.DrawColunm(resPtDrawPt.XSymble, resPtDrawPt.InsertPt, resPtDrawPt.GetRotateAngle, resPtDrawPt.IsMirror, pDrawData)
                                End If
                            Else
                                insCol = RenraRio.DrawXInstance.DrawColunm(resPtDrawPt.XSymble, resPtDrawPt.InsertPt, resPtDrawPt.GetRotateAngle, resPtDrawPt.IsMirror, pDrawData)
                            End If
                        ' Name and shape both matched, so the existing symbol is reused.
                        Case Else
                            insCol = RenraRio.DrawXInstance.DrawColunm(resPtDrawPt.XSymble, resPtDrawPt.InsertPt, resPtDrawPt.GetRotateAngle, resPtDrawPt.IsMirror, pDrawData)
                    End Select
                End If
            End If

            ' HasName is set only when something was actually drawn.
            If insCol IsNot Nothing Then
                resPtDrawPt.Instanse = insCol
                resPtDrawPt.HasName = True
            End If
            Return resPtDrawPt
        End Function

        ''' <summary>
        ''' Places a pole that has no name. It reuses a default symbol whose shape matches and
        ''' otherwise creates a new default-named symbol. HasName is always False, and Instanse may
        ''' be Nothing.
        ''' </summary>
        Private Function NewNoNameInstanceByPole(ByVal pPole As Pole, ByVal pDrawData As RenraRio.XDbInstance.InsParamColumn) As ResultDrawPointComponent
            Dim resInsCol As RenraRio.XDbInstance.XInstanceColumn = Nothing
            Dim resPto As New ResultDrawPointComponent

            If TypeOf pPole.Geometry Is BelneVia.Geometry.CxCircle Then
                Dim circle As BelneVia.Geometry.CxCircle = pPole.Geometry
                '已有的符号化
                For Each symbleItem As RenraRio.XDbSymble.XSymbleColunm In mMgrSy.DefultSyDic.Values
                    If TypeOf symbleItem Is RenraRio.XDbSymble.XSymbleColunmCircle Then
                        ' Radii must differ by less than 1. Example: a symbol with R 250 matches
                        ' radius 250.7 but not 251.
                        If Math.Abs((CType(symbleItem, RenraRio.XDbSymble.XSymbleColunmCircle).R - circle.Radius)) < 1 Then
                            resInsCol = RenraRio.DrawXInstance.DrawColunm(symbleItem, circle.InsertPt, 0, False, pDrawData)
                            resPto.MappingSymble = EMappingSymble.MappingSymbleGraphy
                            Exit For
                        End If
                    End If
                Next

                If resInsCol Is Nothing Then
                    ' GetMaxDefultName supplies the name for a newly created default symbol.
                    Dim defsyName As String = mMgrSy.GetMaxDefultName()
                    Dim symble As RenraRio.XDbSymble.XSymbleColunmCircle = m_DbM.MxDraw.CreateXSymbleCircleColunm(defsyName, pDrawData.FloorNum, CInt(circle.Radius), False)
                    mMgrSy.AddDefaultXSymble(symble)
                    resInsCol = RenraRio.DrawXInstance.DrawColunm(symble, circle.InsertPt, 0, False, pDrawData)
                    resPto.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
                End If
            Else
                Dim TempPto As New ResultDrawPointComponent
                Dim PoleJiaolPort As MxDrawXLib.MxDrawPolyline = pPole.Geometry.mEntity

                '已有的符号化
                For Each symbleItem As RenraRio.XDbSymble.XSymbleColunm In mMgrSy.DefultSyDic.Values
                    If TypeOf symbleItem Is RenraRio.XDbSymble.XSymbleColunmCircle Then Continue For
                    ' On a match, IsSameClosedPolyline writes the insert point, rotation and
                    ' mirror flag needed to lay the symbol onto this outline into TempPto.
                    If RaldaZa.MxBase.MxMath.PolylineUtil.IsSameClosedPolyline(symbleItem.GetGeometry(), PoleJiaolPort, TempPto.InsertPt, TempPto.RotateAng, TempPto.IsMirror) Then
                        resInsCol = RenraRio.DrawXInstance.DrawColunm(symbleItem, TempPto.InsertPt, TempPto.GetRotateAngle, TempPto.IsMirror, pDrawData)
                        resPto.MappingSymble = EMappingSymble.MappingSymbleGraphy
                        Exit For
                    End If
                Next

                If resInsCol Is Nothing Then
                    Dim symbole As RenraRio.XDbSymble.XSymbleColunm = Nothing
                    If TypeOf pPole.Geometry Is BelneVia.Geometry.CxSpecial Then
                        Dim defsyName As String = mMgrSy.GetMaxDefultName()
                        Dim geSpecial As BelneVia.Geometry.CxSpecial = pPole.Geometry
                        symbole = m_DbM.MxDraw.CreateXSymbleSpecialColunm(defsyName, pDrawData.FloorNum, PoleJiaolPort, False)
                        resInsCol = RenraRio.DrawXInstance.DrawColunm(symbole, geSpecial.InsertPt, 0, False, pDrawData)
                        resPto.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
                        symbole.IsRecoNew = True
                    ElseIf TypeOf pPole.Geometry Is BelneVia.Geometry.CxRect Then
                        Dim geo As BelneVia.Geometry.CxRect = pPole.Geometry
                        symbole = m_DbM.MxDraw.CreateXSymbleRectColunm(mMgrSy.GetMaxDefultName(), pDrawData.FloorNum, CInt(geo.Length), CInt(geo.Width), False)
                        ' The Boolean result is ignored here; the call is only used to fill in
                        ' TempPto's placement for the new rectangle symbol.
                        RaldaZa.MxBase.MxMath.PolylineUtil.IsSameClosedPolyline(symbole.GetGeometry(),
                                                                          PoleJiaolPort,
                                                                          TempPto.InsertPt, TempPto.RotateAng, TempPto.IsMirror)
                        resInsCol = RenraRio.DrawXInstance.DrawColunm(symbole, TempPto.InsertPt, TempPto.RotateAng, TempPto.IsMirror, pDrawData)
                        resPto.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
                        symbole.IsRecoNew = True
                    End If
                    ' New shapes become default symbols, so later unnamed poles with the same
                    ' outline reuse them.
                    mMgrSy.AddDefaultXSymble(symbole)
                End If
            End If
            resPto.Instanse = resInsCol
            resPto.HasName = False
            Return resPto
        End Function

        ''' <summary>
        ''' Draws a single pole outside Draw, in update mode, so a name or shape conflict can prompt
        ''' the user. It returns the new entity, or Nothing when nothing was placed.
        ''' </summary>
        Public Shared Function DrawPole(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pPole As Pole, ByVal pParamClass As RenraRio.XDbInstance.InsParamColumn) As MxDrawXLib.MxDrawEntity
            '绘制构件对象
            Dim cHandle As New PoleHandle
            ' The component layer is made visible before drawing.
            RaldaZa.MxBase.Layer.LayerOperate.SetLayerVisible(m_DbM.CptCadObj, pParamClass.GetCptLayer(), True)
            cHandle.InitXSymble(pParamClass.FloorNum, False)
            Dim resPtDrawPt As ResultDrawPointComponent = cHandle.DrawInsColumn(pPole, pParamClass, True)
            If resPtDrawPt Is Nothing Then Return Nothing
            ' After the user chose to delete the conflicting symbol, mMgrSy is cleared and
            ' reloaded, so the deleted symbol is no longer matched and a fresh one can be created.
            If resPtDrawPt.IsRetry Then
                cHandle.mMgrSy.Clear()
                cHandle.InitXSymble(pParamClass.FloorNum, False)
                resPtDrawPt = cHandle.NewInstanceByPole(pPole, pParamClass, True)
                If resPtDrawPt.Instanse Is Nothing Then Return Nothing
            End If

            Dim ent As MxDrawXLib.MxDrawEntity = resPtDrawPt.Instanse.GetEntity

            Dim QuickSetClose As New SetClose
            QuickSetClose.SetClosePole(ent)

            ' Listeners are told about the new instance only after SetClosePole has run on it.
            m_DbM.RaiseAddInstanceEnd(mxCadObj, New RenraRio.CxEvent.AddInstanceEndEventArgs(ent))
            Return ent
        End Function

        ''' <summary>
        ''' Copies pole instances to param.FloorId. The target floor's pole entities are cleared
        ''' first, then each source symbol is mapped to a target symbol with the same name, or
        ''' copied there when none exists.
        ''' </summary>
        Public Overrides Sub CopyEntityToFloorNum(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal param As CopyInfoParam)
            Dim newPilarParam As New RenraRio.XDbInstance.InsParamColumn(param.FloorId)
            '删除所在楼层或底图号的Pi普通图元
            m_DbM.MxDraw.DeleteByComponentType(BuildPLAN_TYPE.BUILDPLAN_STRUCT_POLE, param.FloorId, param.DelXSymble)

            '获取目标楼层的符号化数据
            Dim destPt As Integer = param.FloorId
            Dim threeSymbles As List(Of RenraRio.XDbSymble.XSymble) = m_DbM.MxDraw.GetXSymbleOfType(BuildPLAN_TYPE.BUILDPLAN_STRUCT_POLE, destPt)
            ' Target symbols are keyed by name. Only the first symbol with a given name is kept,
            ' since adding a duplicate key to a Collection would throw.
            Dim newPilarSymbleCol As New Collection
            If threeSymbles IsNot Nothing Then
                For Each xsyItem As RenraRio.XDbSymble.XSymble In threeSymbles
                    If newPilarSymbleCol.Contains(xsyItem.Name) Then
                        Continue For
                    Else
                        newPilarSymbleCol.Add(xsyItem, xsyItem.Name)
                    End If
                Next
            End If

            ' Entities are grouped by block name, so all entities in a group share one symbol.
            ' Each group is assumed to hold at least one entity.
            Dim gourpCol As Collection = GetGroupByBlockName(mxCadObj, param.Datas)
            '遍历分组数据
            For Each entList As List(Of MxDrawXLib.MxDrawEntity) In gourpCol
                ' The group's symbol is found from its first entity's id.
                Dim xSymble As RenraRio.XDbSymble.XSymble = m_DbM.MxDraw.GetXSymbleByInsId(entList(0).ObjectID)
                Dim NewThreeSymble As RenraRio.XDbSymble.XSymble = Nothing
                If newPilarSymbleCol.Contains(xSymble.Name) Then
                    NewThreeSymble = newPilarSymbleCol(xSymble.Name)
                Else
                    NewThreeSymble = m_DbM.MxDraw.CopyByXSymble(xSymble, destPt, False, False)
                End If
                ' A symbol that could not be copied causes the whole group to be skipped.
                If NewThreeSymble Is Nothing Then Continue For
                For Each entTemp As MxDrawXLib.MxDrawEntity In entList
                    Dim entNew As MxDrawXLib.MxDrawEntity = entTemp.Copy
                    ' Each copy goes on the target floor's component layer and is then pointed at
                    ' the target symbol through its handle.
                    entNew.Layer = newPilarParam.GetCptLayer
                    RenraRio.XComponentParam.SetBlockName(entNew, NewThreeSymble.GetHandle)
                    entNew.AssertWriteEnabled()
                Next
            Next
        End Sub

    End Class

End Namespace
