' Builds foundation instances on one floor from recognized eDLJC poles. Each pole's outline is
' matched against the floor's symbols, which are kept in a SymbleRecoMgr, and a new symbol is
' created when nothing matches. Draw runs a batch: InitXSymble loads the symbols, then each pole
' passes through DrawInsIF and afterwards through CheckPointComponentDljc, which clears
' overlapping duplicates. DrawDljc handles a single pole with a fresh handle and retries once
' after a mismatched symbol is deleted. The symbol manager must be loaded before either instance
' builder runs, because both read it and add to it.
Imports RenraRio
Imports RenraRio.DB
Imports RenraRio.XDbSymble
Imports BelneVia.Box
Imports BelneVia.Geometry
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxMath
Imports RaldaZa.MxBase.MxGraphic

Namespace CxFmLib
Public Class DLJCHandle
    Inherits CxDrawHandle

    ''' <summary>
    ''' Symbol store for one floor, owned by this handle. Symbols created while drawing are added
    ''' here, so later poles in the same run can reuse them.
    ''' </summary>
    Private mMgrSy As New SymbleRecoMgr

    Public Sub New()
        Me.ComponentType = EnumCptType.eDLJC
    End Sub

    ''' <summary>
    ''' Queues a pole; Draw handles the queued poles in the order they were added.
    ''' </summary>
    Public Sub AddDLJC(pole As Pole)
        Me.mObjCol.Add(pole)
    End Sub

    '获取XSymble信息
    Private Sub InitXSymble(floor As Integer, isDelXsymble As Boolean)
        Dim symbleList As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(EnumCptType.eDLJC, floor)
        ' The project prefix is used only when its switch parameter is on; otherwise the literal
        ' "CB" is passed.
        Dim initName As String
        If m_DbM.ProjectDefaultDb.Parameter(BuildParameter.enum_RebarSys_IsCBPrefix).AsBoolean Then
            initName = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.enum_RebarSys_CBPrefix).AsString
        Else
            initName = "CB"
        End If
        ' Hands the floor's symbols, the name prefix and the delete flag to the manager, which the
        ' matching in both instance builders then reads.
        mMgrSy.InitData(symbleList, initName, isDelXsymble)
    End Sub


    Public Overrides Sub Draw(mxCadObj As AxMxDrawXLib.AxMxDrawX, pDrawData As DrawComponentInfo)
        Me.DrawAimCadData(mxCadObj, pDrawData)

        Dim pInsParaIf As New XDbInstance.InsParamIF(pDrawData.FloorNum)
        ' Must run before the loop so every pole is matched against the floor's current symbols.
        Me.InitXSymble(pDrawData.FloorNum, pDrawData.IsDeleteCpt)
        Dim thick As Integer = m_DbM.ProjectDefaultDb.Parameter(BuildParameter.Enum_BuildPara_DLJC1030006).AsInteger
        For Each dljc As Pole In Me.mObjCol
            ' Every pole gets the project thickness parameter, overwriting its own value.
            ' NewNoNameInstanceByIF reads it when it creates a rectangle symbol.
            dljc.PoleDim.Thick = thick
            Dim resPoint As ResultDrawPointComponent = Me.DrawInsIF(dljc, pInsParaIf, True)
            ' Poles that yield no instance, including a retry result, are skipped and never
            ' recorded.
            If resPoint Is Nothing OrElse resPoint.Instanse Is Nothing Then Continue For
            Me.RecoResult.AddIns(resPoint.Instanse)

            Dim entDljc As MxDrawXLib.MxDrawEntity = resPoint.Instanse.GetEntity
            ' This check may erase the new instance or earlier ones, and it removes them from
            ' RecoResult as well, so the results stay in step with the drawing.
            Me.CheckPointComponentDljc(entDljc, pDrawData.FloorNum)
        Next

        ' Mirroring runs once, after all poles are drawn.
        Me.MirrorData(pDrawData.DrawingId)
    End Sub


    ''' <summary>
    ''' Dispatches on the name mode. Normal and Error go through NewInstanceByIF, and NoName goes
    ''' through NewNoNameInstanceByIF. NoName and Error first clear the pole's errors, so each is
    ''' left with only its own name code; Normal keeps whatever errors the pole already carries.
    ''' </summary>
    Private Function DrawInsIF(dljc As Pole, pParamClass As XDbInstance.InsParamIF, isUpdata As Boolean) As ResultDrawPointComponent
        Dim rp As ResultDrawPointComponent = Nothing
        Select Case dljc.PoleDim.NameMode
            Case DorroVio.BeamInfo.ENameMode.Normal
                rp = NewInstanceByIF(dljc, pParamClass, isUpdata)
            Case DorroVio.BeamInfo.ENameMode.NoName
                rp = NewNoNameInstanceByIF(dljc, pParamClass)
                dljc.Err.Clear()
                dljc.Err.Add(CptErrorType.err_nameAdd)
            Case DorroVio.BeamInfo.ENameMode.Error
                rp = NewInstanceByIF(dljc, pParamClass, isUpdata)
                dljc.Err.Clear()
                dljc.Err.Add(CptErrorType.err_nameError)
        End Select
        If rp Is Nothing Then Return Nothing
        ' An empty result is returned only when the builder asked for a retry, which lets DrawDljc
        ' rebuild; any other empty result becomes Nothing.
        If rp.Instanse Is Nothing Then Return If(rp.IsRetry, rp, Nothing)

        Dim ent As MxDrawXLib.MxDrawEntity = rp.Instanse.GetEntity
        ' The cast assumes an independent-foundation symbol; its height H1 is converted into the
        ' top level by the floor parameters.
        Dim H1 As Double = CType(rp.Instanse.GetXSymble(), XDbSymble.XSymbleIndependentFoundation).GetNumH()
        CType(rp.Instanse.GetXSymble(), XDbSymble.XSymbleIndependentFoundation).TopLevel = pParamClass.GetTopLevel(H1)

        '先判断是未简化，再判断是虚体、实体，然后是生成实体、获取和更新实体，添加错误码，都处理好
        If rp.MappingSymble = EMappingSymble.MappingSymbleNoMappingGraphy Then dljc.Err.Add(CptErrorType.dljc_err_MappingSymbleNoMappingGraphy)
        ' The errors are written onto the CAD entity so that later checks, such as HasError below,
        ' can read them back from the drawing.
        If Not dljc.Err.IsNothing Then CptErrorTypeUtil.SetError(ent, dljc.Err.GetErrors())

        Return rp
    End Function

    ''' <summary>
    ''' 检查节点是否未简化。未简化，只要判断的绘制的打断节点中是否有一个包含插入的点位构件。如果有，则删除自己，返回True。
    ''' 简化后，点位构件不在打断节点范围内，无需进行插入点检查，也无需删除节点
    ''' 如果错误是未简化的话，则简化时删除插入的点位构件
    ''' </summary>
    ''' <param name="inEntPole"></param>
    ''' <param name="floorNum">预防：和连接一样，再添加一个</param>
    ''' <returns></returns>
    Public Function CheckPointComponentDljc(ByRef inEntPole As MxDrawXLib.MxDrawEntity, floorNum As Integer, Optional isForceDel As Boolean = False) As Boolean
        ' The floor's instance layer of the type, for example floor 3 gives "MxCAD_Instance_3" and
        ' the type, as XSymble.GetInstanceLayer names it.
        Dim layerComponentName As String = XDbSymble.DxConst.xInstanceLay & CStr(floorNum) & EnumCptType.eDLJC.ToString
        ' A nonzero bulge on the first segment is treated as a circle, which is swapped for its
        ' bounding-box rectangle so the intersection tests compare straight outlines.
        Dim polineCPt As MxDrawXLib.MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, inEntPole)
        If polineCPt.GetBulgeAt(0) <> 0 Then  '如果是圆，就处理成矩形
            Dim boxPoints As MxDrawXLib.MxDrawPoints = polineCPt.GetBoundingBox2
            polineCPt = New CxBox(boxPoints.Item(0), boxPoints.Item(1)).ToPolyline()
        End If
        ' The outline is scaled by 5 and its points define the search region for neighbouring
        ' instances on this floor's layer.
        Dim poline As MxDrawXLib.MxDrawPolyline = PolylineUtil.ScalePolyline(polineCPt, 5)
        Dim points As MxDrawXLib.MxDrawPoints = PolylineUtil.ToPoints(poline)

        Dim ents As List(Of MxDrawXLib.MxDrawEntity) = GraphicFilter.GetEntityOfPs(points, layerComponentName, RenraRio.EnumCptType.eDLJC, True, False)
        ' No hits, or a single hit (the pole itself), means there is nothing to resolve.
        If ents Is Nothing OrElse ents.Count = 1 Then Return False
        ' True when this pole was drawn without a name.
        Dim hasNames As Boolean = CptErrorTypeUtil.HasError(inEntPole, CptErrorType.err_nameAdd)

        For Each ent As MxDrawXLib.MxDrawEntity In ents
            If ent.ObjectID = inEntPole.ObjectID Then Continue For
            ' In forced mode the first other entity found is erased and the search ends.
            If isForceDel Then ent.Erase() : Return False  '电气切换时，直接删除消除误差
            Dim tmppoline As MxDrawXLib.MxDrawPolyline = XComponentParam.GetComponentProfle(m_DbM.CptCadObj, ent)
            If tmppoline.GetBulgeAt(0) <> 0 Then  '如果是圆，就处理成矩形
                Dim boxPoints As MxDrawXLib.MxDrawPoints = tmppoline.GetBoundingBox2
                tmppoline = New CxBox(boxPoints.Item(0), boxPoints.Item(1)).ToPolyline()
            End If
            ' A neighbour counts only if it intersects the scaled outline or one outline contains
            ' the other; note that the reverse containment test uses the unscaled outline.
            If Not GeometryMath.IsEntityInserct(poline, tmppoline) Then
                If Not PolylineUtil.IsContains(poline, tmppoline) AndAlso Not PolylineUtil.IsContains(tmppoline, polineCPt) Then Continue For
            End If
            Dim hasName As Boolean = CptErrorTypeUtil.HasError(ent, CptErrorType.err_nameAdd)
            ' Named poles win. If this pole is unnamed and the neighbour is named, this pole is
            ' erased. If both are unnamed, the neighbour is erased. Either case returns True right
            ' away.
            If hasNames Then
                If Not hasName Then
                    Me.RecoResult.Remove(inEntPole.ObjectID)
                    inEntPole.Erase()
                    Return True
                Else
                    Me.RecoResult.Remove(ent.ObjectID)
                    ent.Erase()
                    Return True
                End If
            Else
                ' A named pole erases every overlapping neighbour and keeps scanning, so the
                ' function returns False.
                Me.RecoResult.Remove(ent.ObjectID)
                ent.Erase()
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 无名称的简化
    ''' </summary>
    ''' <param name="pPole"></param>
    ''' <param name="pDrawData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NewNoNameInstanceByIF(pPole As Pole, pDrawData As XDbInstance.InsParamIF) As ResultDrawPointComponent
        Dim rp As New ResultDrawPointComponent
        Dim pline As MxDrawXLib.MxDrawPolyline = pPole.Geometry.mEntity
        Dim instanse As XDbInstance.XInstance = Nothing
        ' The first default symbol whose closed outline matches fills in the insert point,
        ' rotation and mirror on rp.
        For Each symble As XSymbleIndependentFoundation In Me.mMgrSy.DefultSyDic.Values
            If PolylineUtil.IsSameClosedPolyline(symble.GetGeometry, pline, rp.InsertPt, rp.RotateAng, rp.IsMirror) Then
                instanse = DrawXInstance.DrawIndependentFoundation(symble, rp.InsertPt, rp.GetRotateAngle(),
                                                                    rp.IsMirror, pDrawData)
                rp.MappingSymble = EMappingSymble.MappingSymbleGraphy
                Exit For
            End If
        Next

        '标识未识别
        If instanse Is Nothing Then
            Dim symble As XSymbleIndependentFoundation = Nothing
            ' When nothing matches, a new symbol is created under the manager's next default name.
            ' A special shape gets 400 mm and is placed at its own insert point with no rotation.
            ' A rectangle uses its length, width and thickness, and its placement is then found by
            ' matching the outline against the new symbol.
            If TypeOf pPole.Geometry Is CxSpecial Then
                Dim initname As String = mMgrSy.GetMaxDefultName
                Dim icfse As CxSpecial = pPole.Geometry
                symble = m_DbM.MxDraw.CreateXSymbleSpecialIF(initname, pDrawData.FloorNum, pline, 400, False)  '单位mm
                instanse = DrawXInstance.DrawIndependentFoundation(symble,
                                                                    icfse.InsertPt, 0, False, pDrawData)
                symble.IsRecoNew = True
            ElseIf TypeOf pPole.Geometry Is CxRect Then
                Dim icfse As CxRect = pPole.Geometry
                symble = m_DbM.MxDraw.CreateXSymbleIFFirst(Me.mMgrSy.GetMaxDefultName, pDrawData.FloorNum, icfse.Length, icfse.Width, pPole.PoleDim.Thick, False)
                PolylineUtil.IsSameClosedPolyline(symble.GetGeometry, pline, rp.InsertPt, rp.RotateAng, rp.IsMirror)
                instanse = DrawXInstance.DrawIndependentFoundation(symble, rp.InsertPt, rp.RotateAng, rp.IsMirror, pDrawData)
                symble.IsRecoNew = True
            End If
            ' Registered so that later unnamed poles with the same outline match it and do not
            ' create another symbol.
            Me.mMgrSy.AddDefaultXSymble(symble)

            rp.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
        End If

        rp.Instanse = instanse
        rp.HasName = False
        Return rp
    End Function

    Private Function NewInstanceByIF(pPole As Pole, pDrawData As XDbInstance.InsParamIF, isUpdata As Boolean) As ResultDrawPointComponent
        Dim rp As ResultDrawPointComponent = Nothing
        Dim instanse As XDbInstance.XInstance = Nothing
        Dim pline As MxDrawXLib.MxDrawPolyline = pPole.Geometry.mEntity
        ' The manager looks up by outline and name, filling rp with the placement and the mapping
        ' state.
        If mMgrSy.GetAreaGraphyInfo(pline, pPole.PoleDim.Name, rp) Then
            ' No symbol exists for this name, so one is created from the geometry and registered.
            ' The lookup is then run again to obtain the placement for the new symbol.
            If rp.MappingSymble = EMappingSymble.NoMappingSymbleGraphy Then
                If TypeOf pPole.Geometry Is CxRect Then
                    Dim cbpl As CxRect = pPole.Geometry
                    Dim symble As XSymbleIFFirst = m_DbM.MxDraw.CreateXSymbleIFFirst(pPole.PoleDim.Name, pDrawData.FloorNum, cbpl.Width, cbpl.Length, pPole.PoleDim.Thick, False)
                    If symble Is Nothing Then Return Nothing
                    mMgrSy.AddXSymble(symble)
                    If Not mMgrSy.GetAreaGraphyInfo(pline, pPole.PoleDim.Name, rp) Then Return Nothing
                    instanse = DrawXInstance.DrawIndependentFoundation(symble, rp.InsertPt,
                                                                    rp.GetRotateAngle(), rp.IsMirror, pDrawData)
                    rp.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
                    symble.IsRecoNew = True
                ElseIf TypeOf pPole.Geometry Is CxSpecial Then
                    Dim cbps As CxSpecial = pPole.Geometry
                    Dim symble As XSymbleIFSpecial = m_DbM.MxDraw.CreateXSymbleSpecialIF(rp.Name, pDrawData.FloorNum, pline, pPole.PoleDim.Thick, False)
                    If symble Is Nothing Then Return Nothing
                    mMgrSy.AddXSymble(symble)
                    mMgrSy.GetAreaGraphyInfo(pline, pPole.PoleDim.Name, rp)
                    instanse = DrawXInstance.DrawIndependentFoundation(symble, rp.InsertPt,
                                                                    rp.GetRotateAngle(), rp.IsMirror, pDrawData)
                    rp.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
                    symble.IsRecoNew = True
                End If
            ElseIf rp.MappingSymble = EMappingSymble.MappingSymbleNoMappingGraphy Then
                If isUpdata Then
                    If Not m_UiM.DrawParam.IsIgnore Then
                        Dim frm As New Tip()
                        frm.Label1.Text = "与基础说明中尺寸一致的插入点构件外框线不存在！"
                        frm.ShowDialog()
                    End If
                    If m_UiM.DrawParam.IsYes Then
                        m_DbM.MxDraw.DeleteByXSymble(rp.XSymble, True)
                        rp.IsRetry = True
                    Else
                        instanse = DrawXInstance.DrawIndependentFoundation(rp.XSymble, rp.InsertPt,
                                                                    rp.GetRotateAngle(), rp.IsMirror, pDrawData)
                    End If
                Else
                    instanse = DrawXInstance.DrawIndependentFoundation(rp.XSymble, rp.InsertPt,
                                                                    rp.GetRotateAngle(), rp.IsMirror, pDrawData)
                End If
            Else
                ' The name and outline both match, so the existing symbol is drawn as is.
                instanse = DrawXInstance.DrawIndependentFoundation(rp.XSymble, rp.InsertPt,
                                                                    rp.GetRotateAngle(), rp.IsMirror, pDrawData)
            End If
        End If

        rp.Instanse = instanse
        rp.HasName = True
        Return rp
    End Function

    Public Shared Sub DrawDljc(mxCadObj As AxMxDrawXLib.AxMxDrawX, dljc As Pole, pParamClass As XDbInstance.InsParamIF)
        ' Circle outlines are not drawn by this path.
        If TypeOf (dljc.Geometry.mEntity) Is MxDrawXLib.MxDrawCircle Then Return
        ' A fresh handle keeps this symbol manager and its RecoResult separate from any batch
        ' Draw.
        Dim mgr As New DLJCHandle

        mgr.InitXSymble(pParamClass.FloorNum, False)
        Dim symbleList As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType(EnumCptType.eDLJC, pParamClass.FloorNum)
        If symbleList IsNot Nothing Then
            For Each xs As XSymble In symbleList
                ' A symbol with the pole's name supplies the thickness (H1) and the type. Each
                ' non-matching symbol checked before it sets "ANB-F", which a later match
                ' overwrites.
                If xs.Name = dljc.PoleDim.Name Then
                    Dim symb As XSymbleIndependentFoundation = xs
                    dljc.PoleDim.Thick = symb.H1
                    dljc.PoleDim.Type = symb.IFType
                    Exit For
                Else
                    dljc.PoleDim.Type = "ANB-F"
                End If
            Next
        Else
            dljc.PoleDim.Type = "ANB-F"
        End If

        ' A thickness still at zero, with no symbol found or symbol H1 of 0, falls back to the
        ' floor parameter.
        If dljc.PoleDim.Thick = 0 Then dljc.PoleDim.Thick = pParamClass.Thick
        Dim resPoint As ResultDrawPointComponent = mgr.DrawInsIF(dljc, pParamClass, True)
        If resPoint Is Nothing Then Return

        ' After a retry the deleted symbol is gone, so the manager is cleared and reloaded before
        ' the named path runs again and recreates the symbol.
        If resPoint.IsRetry Then
            mgr.mMgrSy.Clear()
            mgr.InitXSymble(pParamClass.FloorNum, False)
            resPoint = mgr.NewInstanceByIF(dljc, pParamClass, True)
        End If
        Dim ent As MxDrawXLib.MxDrawEntity = resPoint.Instanse.GetEntity
        ' Notifies listeners that an instance was added, passing its CAD entity.
        m_DbM.RaiseAddInstanceEnd(mxCadObj, New CxEvent.AddInstanceEndEventArgs(ent))
    End Sub

End Class
End Namespace
