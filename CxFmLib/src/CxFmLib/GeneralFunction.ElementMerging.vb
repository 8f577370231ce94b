' Merges pairs of matching building components in an MxDraw drawing: base beams, core walls, brick
' walls and slabs. It also starts the cut-board and merge commands and draws a cross marker.
' GetXSymbleParameter wraps an entity in an XSymbleParameter and draws a highlighted copy of its
' profile, keeping that copy's handle in plHandle so ErasePl can remove it later. MergeTwoObj
' checks the pair with IsSameXSymble and compares attributes per component kind. It then hands off
' to MergeBaseBeam, MergeLine or MergeBoard and reports any refusal through NoMergeTip. Each
' successful merge reshapes one entity, erases the other and refreshes the display, all through
' the shared PubModule.m_DbM.CptCadObj.
Imports BelneVia.Command
Imports RaldaZa
Namespace CxFmLib
Partial Public Class GeneralFunction
#Region "绘制指北针"
    ''' <summary>
    ''' Draws an X of two yellow lines at weight 030 centred on sourcePoint. It returns both line
    ''' handles so the caller can find or erase the marker later.
    ''' </summary>
    Private Function DrawPointSign(sourcePoint As MxDrawXLib.MxDrawPoint) As List(Of String)
        Dim nColor As MxDrawXLib.MxDrawMcCmColor = New MxDrawXLib.MxDrawMcCmColor
        nColor.SetRGB(255, 255, 0)
        Dim ptBottom As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
        Dim ptTop As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
        Dim ptLeft As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
        Dim ptRight As MxDrawXLib.MxDrawPoint = New MxDrawXLib.MxDrawPoint
        ptBottom.X = sourcePoint.X - 50
        ptBottom.Y = sourcePoint.Y - 50
        ptTop.X = sourcePoint.X + 50
        ptTop.Y = sourcePoint.Y + 50
        ptLeft.X = sourcePoint.X - 50
        ptLeft.Y = sourcePoint.Y + 50
        ptRight.X = sourcePoint.X + 50
        ptRight.Y = sourcePoint.Y - 50


        ' DrawEntity adds the constructed line to the drawing and returns its id, and
        ' ObjectIdToObject turns that id back into a line object so colour and weight can be set
        ' on the drawn entity.
        Dim pMxdrawLine1 As MxDrawXLib.MxDrawLine = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(MxBase.MxGraphic.GraphicConstruct.ConstructLine(ptBottom, ptTop)))
        pMxdrawLine1.TrueColor = nColor
        pMxdrawLine1.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030

        Dim pMxdrawLine2 As MxDrawXLib.MxDrawLine = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(MxBase.MxGraphic.GraphicConstruct.ConstructLine(ptLeft, ptRight)))
        pMxdrawLine2.TrueColor = nColor
        pMxdrawLine2.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
        Dim nList As New List(Of String)
        nList.Add(pMxdrawLine1.handle)
        nList.Add(pMxdrawLine2.handle)
        Return nList
    End Function

#End Region

#Region "切割板"
    ''' <summary>
    ''' Shared, so it needs no instance. It runs the CutBoard command against the shared CAD object,
    ''' and the command's result is not used.
    ''' </summary>
    Public Shared Sub GetCutBoard()
        Dim vResult = ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(CutBoard))
    End Sub
#End Region


#Region "合并"
    Public Sub GetMerge()
        ' Unlike GetCutBoard, this passes the current instance in the command's argument array.
        Dim vResult = ExcuteCmdManager.Excute(PubModule.m_DbM.CptCadObj, GetType(Merge), New Object() {Me})
    End Sub
#End Region


    ''' <summary>
    ''' Returns True only when the two components were actually merged. On a refusal it sets
    ''' NoMergeTip: 1 means the attributes matched but the geometric merge failed, 2 means wall
    ''' levels differ, 3 means name or size differ, 4 means the board merge failed, and 5 means the
    ''' component types differ. When the symble is none of the four kinds handled here, it returns
    ''' False and leaves NoMergeTip unchanged.
    ''' </summary>
    Private Function MergeTwoObj(pXSymbleParameter1 As XSymbleParameter, pXSymbleParameter2 As XSymbleParameter, ByRef NoMergeTip As Integer) As Boolean
        If IsSameXSymble(pXSymbleParameter1, pXSymbleParameter2) Then
            If TypeOf (pXSymbleParameter1.pXSymble) Is RenraRio.XDbSymble.XSymbleBaseBeam Then '合并基础梁
                Dim pBaseBeam As RenraRio.XDbInstance.XInstanceBaseBeam = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter1.pCustomEntity)
                Dim pBaseBeam2 As RenraRio.XDbInstance.XInstanceBaseBeam = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter2.pCustomEntity)
                ' Base beams must match on name, width and height. Levels are not compared for
                ' this kind.
                If pBaseBeam.Name = pBaseBeam2.Name AndAlso pBaseBeam.Width = pBaseBeam2.Width AndAlso pBaseBeam.Height = pBaseBeam2.Height Then
                    If MergeBaseBeam(pBaseBeam, pBaseBeam2) = True Then
                        Return True
                    Else
                        NoMergeTip = 1
                    End If
                Else
                    NoMergeTip = 3
                End If
            ElseIf TypeOf (pXSymbleParameter1.pXSymble) Is RenraRio.XDbSymble.XSymbleCoreWall Then '合并核心筒
                Dim pCorewall As RenraRio.XDbInstance.XInstanceCoreWall = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter1.pCustomEntity)
                Dim pCorewall2 As RenraRio.XDbInstance.XInstanceCoreWall = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter2.pCustomEntity)
                If pCorewall.Name = pCorewall2.Name AndAlso pCorewall.Width = pCorewall2.Width AndAlso pCorewall.TopLevel = pCorewall2.TopLevel AndAlso pCorewall.BottomLevel = pCorewall2.BottomLevel Then
                    If MergeLine(pXSymbleParameter1, pXSymbleParameter2) = True Then
                        Return True
                    Else
                        NoMergeTip = 1
                    End If
                Else
                    ' Level differences take priority. A pair that differs in both name and levels
                    ' reports 2, and 3 is reported only when the levels agree but the name or
                    ' width differs.
                    If pCorewall.TopLevel <> pCorewall2.TopLevel OrElse pCorewall.BottomLevel <> pCorewall2.BottomLevel Then
                        NoMergeTip = 2
                    Else
                        NoMergeTip = 3
                    End If
                End If
            ElseIf TypeOf (pXSymbleParameter1.pXSymble) Is RenraRio.XDbSymble.XSymbleBrickWall Then '砌块墙
                Dim pBrickWall As RenraRio.XDbInstance.XInstanceBrickWall = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter1.pCustomEntity)
                Dim pBrickWall2 As RenraRio.XDbInstance.XInstanceBrickWall = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pXSymbleParameter2.pCustomEntity)
                If pBrickWall.Name = pBrickWall2.Name AndAlso pBrickWall.Width = pBrickWall2.Width AndAlso pBrickWall.TopLevel = pBrickWall2.TopLevel AndAlso pBrickWall.BottomLevel = pBrickWall2.BottomLevel Then
                    If MergeLine(pXSymbleParameter1, pXSymbleParameter2) = True Then
                        Return True
                    Else
                        NoMergeTip = 1
                    End If

                Else
                    If pBrickWall.TopLevel <> pBrickWall2.TopLevel OrElse pBrickWall.BottomLevel <> pBrickWall2.BottomLevel Then
                        NoMergeTip = 2
                    Else
                        NoMergeTip = 3
                    End If
                End If
            ElseIf TypeOf (pXSymbleParameter1.pXSymble) Is RenraRio.XDbSymble.XSymbleBoard Then
                ' Boards are compared by symble name only. Outline compatibility is left to
                ' MergeBoard.
                If pXSymbleParameter1.pXSymble.Name = pXSymbleParameter2.pXSymble.Name Then
                    If MergeBoard(pXSymbleParameter1, pXSymbleParameter2) = True Then
                        Return True
                    Else
                        NoMergeTip = 4
                    End If
                Else
                    NoMergeTip = 3
                End If
            End If
        Else
            ' IsSameXSymble compares only ComponentType, so a pair reaching the branches above
            ' already shares a type, and pXSymbleParameter2's kind is taken to match
            ' pXSymbleParameter1's.
            NoMergeTip = 5
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when the entity is not a custom entity, when its block name resolves to no
    ''' symble, when the symble is not one of the five kinds below, or when a board has another
    ''' component type or no profile. In every non-Nothing result, plHandle holds a newly drawn
    ''' highlight polyline that stays in the drawing until ErasePl removes it.
    ''' </summary>
    Private Function GetXSymbleParameter(pEntity As MxDrawXLib.MxDrawEntity) As XSymbleParameter
        If TypeOf (pEntity) Is MxDrawXLib.MxDrawCustomEntity Then
            Dim pObjAParameter As New XSymbleParameter
            Dim pObjABlockName As String = RenraRio.XComponentParam.GetBlockName(PubModule.m_DbM.CptCadObj, pEntity.ObjectID)
            Dim pObjAXSymble As RenraRio.XDbSymble.XSymble
            pObjAXSymble = PubModule.m_DbM.MxDraw.HandleToXSymble(pObjABlockName)
            ' The symble is looked up through the block name read from the entity, not through the
            ' entity's own handle.
            If pObjAXSymble Is Nothing Then Return Nothing
            If TypeOf (pObjAXSymble) Is RenraRio.XDbSymble.XSymbleFoundationBeam Then
                Dim pObjAProfile As MxDrawXLib.MxDrawPolyline
                pObjAProfile = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, pEntity)
                ' The profile is drawn as a separate entity and re-read by id. The highlight
                ' therefore lives apart from the component, and its handle, not the component's,
                ' goes into plHandle.
                pObjAProfile = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(pObjAProfile))
                pObjAProfile.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 255, 0)
                pObjAProfile.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
                pObjAParameter.plHandle = pObjAProfile.handle
                pObjAParameter.pXSymble = pObjAXSymble
                pObjAParameter.pEntityHandle = pEntity.handle
                pObjAParameter.pCustomEntity = pEntity
                Return pObjAParameter
            ElseIf TypeOf (pObjAXSymble) Is RenraRio.XDbSymble.XSymbleBeam Then
                Dim pObjAProfile As MxDrawXLib.MxDrawPolyline
                pObjAProfile = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, pEntity)
                pObjAProfile = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(pObjAProfile))
                pObjAProfile.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 255, 0)
                pObjAProfile.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
                pObjAParameter.plHandle = pObjAProfile.handle
                pObjAParameter.pXSymble = pObjAXSymble
                pObjAParameter.pEntityHandle = pEntity.handle
                pObjAParameter.pCustomEntity = pEntity
                Return pObjAParameter
            ElseIf TypeOf (pObjAXSymble) Is RenraRio.XDbSymble.XSymbleCoreWall Then
                Dim pObjAProfile As MxDrawXLib.MxDrawPolyline
                pObjAProfile = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, pEntity)
                pObjAProfile = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(pObjAProfile))
                pObjAProfile.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 255, 0)
                pObjAProfile.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
                pObjAParameter.plHandle = pObjAProfile.handle
                pObjAParameter.pXSymble = pObjAXSymble
                pObjAParameter.pEntityHandle = pEntity.handle
                pObjAParameter.pCustomEntity = pEntity
                Return pObjAParameter
            ElseIf TypeOf (pObjAXSymble) Is RenraRio.XDbSymble.XSymbleBrickWall Then
                Dim pObjAProfile As MxDrawXLib.MxDrawPolyline
                pObjAProfile = RenraRio.XComponentParam.GetComponentProfle(PubModule.m_DbM.CptCadObj, pEntity)
                pObjAProfile = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(pObjAProfile))
                pObjAProfile.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 255, 0)
                pObjAProfile.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
                pObjAParameter.plHandle = pObjAProfile.handle
                pObjAParameter.pXSymble = pObjAXSymble
                pObjAParameter.pEntityHandle = pEntity.handle
                pObjAParameter.pCustomEntity = pEntity
                Return pObjAParameter
            ElseIf TypeOf (pObjAXSymble) Is RenraRio.XDbSymble.XSymbleBoard Then
                ' pBoard is filled only in this branch, and MergeBoard erases board 2 through it,
                ' so board parameters must come from here.
                Dim pObjABoard As RenraRio.XDbInstance.XInstance = RenraRio.XElementCreate.CreateAttrBase(PubModule.m_DbM.CptCadObj, pEntity)
                If pObjABoard Is Nothing Then Return Nothing
                If pObjABoard.ComponentType = RenraRioConstant.SlabBoardConst.ComponentType Then
                    Dim pObjABoardProfile As MxDrawXLib.MxDrawPolyline
                    pObjABoardProfile = RenraRio.XComponentParam.GetBoardProfile(pObjABoard.GetEntity)
                    If pObjABoardProfile Is Nothing Then
                        Return Nothing
                    End If
                    ' The profile is marked closed before it is drawn, so the highlight outline is
                    ' a closed loop. The slab highlight passes (255,0,255) to
                    ' GetColorByComponentType, where the line-type components pass (255,255,0).
                    pObjABoardProfile.IsClosedStatus = True
                    pObjABoardProfile = PubModule.m_DbM.CptCadObj.ObjectIdToObject(PubModule.m_DbM.CptCadObj.DrawEntity(pObjABoardProfile))
                    pObjABoardProfile.TrueColor = PubModule.m_DbM.MxDraw.GetColorByComponentType(255, 0, 255)
                    pObjABoardProfile.Lineweight = MxDrawXLib.MCAD_LWEIGHT.mcadLnWt030
                    pObjAParameter.pXSymble = pObjAXSymble
                    pObjAParameter.pEntityHandle = pEntity.handle
                    pObjAParameter.pBoard = pObjABoard
                    pObjAParameter.plHandle = pObjABoardProfile.handle
                    pObjAParameter.pCustomEntity = pEntity
                    Return pObjAParameter
                End If
            End If
        End If
        Return Nothing
    End Function

#Region "合并板"
    ''' <summary>
    ''' Both board outlines are read and passed together to ZenriRen.CloseClass.GetSingleMaxArea. A
    ''' Nothing from either read or from that call returns False before anything in the drawing
    ''' changes.
    ''' </summary>
    Private Function MergeBoard(pXSymbleParameter1 As XSymbleParameter, pXSymbleParameter2 As XSymbleParameter) As Boolean
        Dim pPlObjA As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(pXSymbleParameter1.pCustomEntity)
        Dim pPlObjB As MxDrawXLib.MxDrawPolyline = RenraRio.XComponentParam.GetBoardProfile(pXSymbleParameter2.pCustomEntity)
        If pPlObjA Is Nothing OrElse pPlObjB Is Nothing Then
            Return False
        End If
        Dim pMergePolyline As MxDrawXLib.MxDrawPolyline = ZenriRen.CloseClass.GetSingleMaxArea({pPlObjA, pPlObjB})
        If pMergePolyline Is Nothing Then
            Return False
        End If
        ' Board 1's draw order is read before its profile is replaced and written back afterwards,
        ' so the merged board keeps board 1's stacking position.
        Dim pPlObjADrawOrder As Integer = PubModule.m_DbM.CptCadObj.GetEntityDrawOrder(pXSymbleParameter1.pCustomEntity.ObjectID)
        RenraRio.XComponentParam.SetFaceComponentProfile(pXSymbleParameter1.pCustomEntity, pMergePolyline)
        PubModule.m_DbM.CptCadObj.SetEntityDrawOrder(pXSymbleParameter1.pCustomEntity.ObjectID, pPlObjADrawOrder)

        ' Board 2 is erased through the instance held in pBoard, not through pCustomEntity, so
        ' pXSymbleParameter2 must carry a pBoard.
        pXSymbleParameter2.pBoard.GetEntity.Erase()
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
        Return True
    End Function
#End Region
    ''' <summary>
    ''' Joins two arcs that share an endpoint within a tolerance of 10. The joined arc is built from
    ''' A's far end, the shared point and B's far end. The four endpoint pairings are tried in
    ''' order, and the first match wins. Example: A runs P to Q and B runs Q to R, so only the third
    ''' test matches and the points passed are P, Q, R. It returns Nothing when no endpoints meet.
    ''' </summary>
    Private Function IsIntersectArc(arcObjA As MxDrawXLib.MxDrawArc, arcObjB As MxDrawXLib.MxDrawArc) As MxDrawXLib.MxDrawArc
        If arcObjA.GetStartPoint.IsEqualTo(arcObjB.GetStartPoint, 10) Then
            Return MxBase.MxGraphic.GraphicConstruct.ConstructArc(arcObjA.GetEndPoint, arcObjA.GetStartPoint, arcObjB.GetEndPoint)
        ElseIf arcObjA.GetStartPoint.IsEqualTo(arcObjB.GetEndPoint, 10) Then
            Return MxBase.MxGraphic.GraphicConstruct.ConstructArc(arcObjA.GetEndPoint, arcObjA.GetStartPoint, arcObjB.GetStartPoint)
        ElseIf arcObjA.GetEndPoint.IsEqualTo(arcObjB.GetStartPoint, 10) Then
            Return MxBase.MxGraphic.GraphicConstruct.ConstructArc(arcObjA.GetStartPoint, arcObjA.GetEndPoint, arcObjB.GetEndPoint)
        ElseIf arcObjA.GetEndPoint.IsEqualTo(arcObjB.GetEndPoint, 10) Then
            Return MxBase.MxGraphic.GraphicConstruct.ConstructArc(arcObjA.GetStartPoint, arcObjA.GetEndPoint, arcObjB.GetStartPoint)
        End If
        Return Nothing
    End Function

#Region "判断点是否为同个位置"
    ''' <summary>
    ''' The test is strict. With rang 10, points (0,0) and (6,8) are exactly 10 apart and count as
    ''' different, while (0,0) and (6,7) count as the same.
    ''' </summary>
    Private Function isSamePt(pt1 As MxDrawXLib.MxDrawPoint, pt2 As MxDrawXLib.MxDrawPoint, rang As Integer) As Boolean

        Dim dLen As Double = MxBase.MxMath.GeometryMath.CalcDistance(pt1, pt2, False)
        If dLen < rang Then
            Return True
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' The survivor depends on direction. If beam 1 starts at beam 2's end, beam 1's spans move
    ''' onto beam 2, beam 1 is erased and AsserMe runs on beam 2. If beam 1 ends at beam 2's start,
    ''' beam 2's spans move onto beam 1, beam 2 is erased and AsserMe runs on beam 1. Beams that meet
    ''' in neither way return False.
    ''' </summary>
    Private Function MergeBaseBeam(pBaseBeam1 As RenraRio.XDbInstance.XInstanceBaseBeam, pBaseBeam2 As RenraRio.XDbInstance.XInstanceBaseBeam) As Boolean
        ' Both ends are compared with a tolerance of 10. When both tests could match, the first
        ' branch is taken and beam 1 is the one erased.
        If isSamePt(pBaseBeam1.sPt, pBaseBeam2.ePt, 10) Then
            For Each vSpanItem In pBaseBeam1.GetSpans
                pBaseBeam2.AddSpan(vSpanItem.GetLocationCuve, vSpanItem.GetDrawWidth, vSpanItem.GetDrawHeight)
            Next
            pBaseBeam1.GetEntity.Erase()
            pBaseBeam2.AsserMe()
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
            Return True
        ElseIf isSamePt(pBaseBeam1.ePt, pBaseBeam2.sPt, 10) Then
            For Each vSpanItem In pBaseBeam2.GetSpans
                pBaseBeam1.AddSpan(vSpanItem.GetLocationCuve, vSpanItem.GetDrawWidth, vSpanItem.GetDrawHeight)
            Next
            pBaseBeam2.GetEntity.Erase()
            pBaseBeam1.AsserMe()
            PubModule.m_DbM.CptCadObj.UpdateDisplay()
            Return True
        End If
        Return False
    End Function

#Region "合并直线或弧形"
    ''' <summary>
    ''' Merges two location curves into pXSymbleParameter1's entity and erases pXSymbleParameter2's
    ''' entity. Each curve must have exactly two location points. It handles only a pair of arcs
    ''' with positive bulges or a pair of straight lines. Mixed pairs and negative bulges fall
    ''' through to False with nothing changed.
    ''' </summary>
    Private Function MergeLine(pXSymbleParameter1 As XSymbleParameter, pXSymbleParameter2 As XSymbleParameter) As Boolean
        Dim pPointA() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity)
        Dim pPointB() As MxDrawXLib.MxDrawPoint = RenraRio.XComponentParam.GetCurveComponentLocationPoints(pXSymbleParameter2.pCustomEntity)
        Dim vBulgeA As Double = RenraRio.XComponentParam.GetCurveComponentBulge(pXSymbleParameter1.pCustomEntity)
        Dim vBulgeB As Double = RenraRio.XComponentParam.GetCurveComponentBulge(pXSymbleParameter2.pCustomEntity)
        If pPointA IsNot Nothing AndAlso pPointB IsNot Nothing AndAlso pPointA.Count = 2 AndAlso pPointB.Count = 2 Then
            If vBulgeA > 0 AndAlso vBulgeB > 0 Then '两个对象均为弧
                Dim pArc1 As MxDrawXLib.MxDrawArc = MxBase.MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, pPointA(0), pPointA(1), vBulgeA)
                Dim pArc2 As MxDrawXLib.MxDrawArc = MxBase.MxGraphic.GraphicConstruct.ConstructArc(PubModule.m_DbM.CptCadObj, pPointB(0), pPointB(1), vBulgeB)
                ' Arcs are joined only when their centres lie within 10 of each other and their
                ' radii differ by less than 10, which means they lie on roughly the same circle.
                ' They must also share an endpoint, which IsIntersectArc checks.
                If isSamePt(pArc1.Center, pArc2.Center, 10) = True Then
                    If Math.Abs(pArc1.Radius - pArc2.Radius) < 10 Then '判断两个弧是否相连
                        Dim pFinalArc As MxDrawXLib.MxDrawArc = IsIntersectArc(pArc1, pArc2)
                        If pFinalArc IsNot Nothing Then
                            ' The joined arc is converted to a polyline before it is written back
                            ' as the new location of entity 1.
                            Dim pPlFinal As MxDrawXLib.MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(pFinalArc)
                            RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pPlFinal)
                            pXSymbleParameter2.pCustomEntity.Erase()
                            PubModule.m_DbM.CptCadObj.UpdateDisplay()
                            Return True
                        End If
                    End If
                End If
            ElseIf vBulgeA = vBulgeB AndAlso vBulgeA = 0 Then '两个对象均为直线
                ' Colinearity and the on-line tests below use a tolerance of 1. The endpoint
                ' matches further down use 10.
                If MxBase.MxMath.GeometryMath.IsTwoLineColinear(pPointA(0), pPointA(1), pPointB(0), pPointB(1), 1) Then
                    ' When either end of A lies on B, the lines overlap. The new line spans the
                    ' two points farthest apart among all four endpoints, so overlapping pieces
                    ' fuse into one line covering both.
                    If MxBase.MxMath.GeometryMath.IsPointOnLine(pPointA(0), pPointB(0), pPointB(1), False, 1) OrElse MxBase.MxMath.GeometryMath.IsPointOnLine(pPointA(1), pPointB(0), pPointB(1), False, 1) Then
                        Dim pMaxLen(3) As MxDrawXLib.MxDrawPoint
                        pMaxLen(0) = pPointA(0)
                        pMaxLen(1) = pPointA(1)
                        pMaxLen(2) = pPointB(0)
                        pMaxLen(3) = pPointB(1)
                        Dim pLinePoints As MxDrawXLib.MxDrawPoints = MxBase.MxMath.GeometryMath.GetMaxLenTwoPoint(pMaxLen)
                        RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pLinePoints.Item(0), pLinePoints.Item(1), 0)
                        pXSymbleParameter2.pCustomEntity.Erase()
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        Return True
                    ElseIf isSamePt(pPointA(0), pPointB(0), 10) Then
                        RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pPointA(1), pPointB(1), 0)
                        pXSymbleParameter2.pCustomEntity.Erase()
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        Return True
                    ElseIf isSamePt(pPointA(0), pPointB(1), 10) Then
                        RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pPointA(1), pPointB(0), 0)
                        pXSymbleParameter2.pCustomEntity.Erase()
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        Return True
                    ElseIf isSamePt(pPointA(1), pPointB(0), 10) Then
                        RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pPointA(0), pPointB(1), 0)
                        pXSymbleParameter2.pCustomEntity.Erase()
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        Return True
                    ElseIf isSamePt(pPointA(1), pPointB(1), 10) Then
                        RenraRio.XComponentParam.SetCurveComponentLocationPoints(pXSymbleParameter1.pCustomEntity, pPointA(0), pPointB(0), 0)
                        pXSymbleParameter2.pCustomEntity.Erase()
                        PubModule.m_DbM.CptCadObj.UpdateDisplay()
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Removes the highlight polylines that GetXSymbleParameter drew. Nothing entries and entries
    ''' with an empty plHandle are skipped. Only the highlights are erased, never the components.
    ''' </summary>
    Private Sub ErasePl(listXSymbleParameter As List(Of XSymbleParameter))
        If listXSymbleParameter.Count > 0 Then
            For Each vItem In listXSymbleParameter
                If vItem IsNot Nothing Then
                    If vItem.plHandle <> "" Then
                        Dim pPl As MxDrawXLib.MxDrawPolyline = PubModule.m_DbM.CptCadObj.HandleToObject(vItem.plHandle)
                        pPl.Erase()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Two parameters count as the same kind when their symbles' ComponentType values are equal.
    ''' Name and dimensions are left to MergeTwoObj.
    ''' </summary>
    Private Function IsSameXSymble(pXSymbleParameter1 As XSymbleParameter, pXSymbleParameter2 As XSymbleParameter) As Boolean
        If pXSymbleParameter1.pXSymble.ComponentType = pXSymbleParameter2.pXSymble.ComponentType Then
            Return True
        End If
        Return False
    End Function
End Class

End Namespace
