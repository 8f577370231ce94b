' Wraps an MxDraw CAD control so the program can clear the drawing, zoom, add tagged lines and
' arcs, and translate drawing entities to and from CadLib graphics blocks. Drawing runs from
' CadLib blocks through DrawObj to the DrawLine and DrawArc overloads, which add entities to the
' current space of mxDB and record a type tag that GetEntityType reads back. Reading runs the
' other way: crossing selections or object ids yield MxDraw entities, which GetGraphyByEntity
' turns into PolyLineBlock, ArcBlock, TextObjectBlock, EllipseBlock or UnionBlock objects with
' bounding rectangles. Arc angles are mirrored as 360 minus the angle on both paths, so a block
' built from an entity draws back at its original angles.
Imports MxDrawXLib


''' <summary>
''' Instance members act on the shared mxService, mxApp and mxDB objects, so every instance works on
''' the same current drawing; the Shared members only convert and measure geometry.
''' </summary>
Public Class MXCadDrawClass
    Public Sub New()
        ' MakeCurrent runs before the selection so that AllSelect and Erase act on this control's
        ' drawing.
        mxService.MakeCurrent()
        Dim ss As MxDrawSelectionSet
        ss = New MxDrawSelectionSet
        ' Selects every entity so that a new instance starts from an empty drawing.
        ss.AllSelect(Nothing)
        If ss.Count > 0 Then
            For i = 0 To ss.Count - 1 Step 1
                ss.Item(i).Erase()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears the drawing the same way as the parameterless constructor, then zooms to the given
    ''' rectangle padded by one unit.
    ''' </summary>
    Public Sub New(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double)
        mxService.MakeCurrent()
        Dim ss As MxDrawSelectionSet
        ss = New MxDrawSelectionSet
        ss.AllSelect(Nothing)
        If ss.Count > 0 Then
            For i = 0 To ss.Count - 1 Step 1
                ss.Item(i).Erase()
            Next
        End If

        ' The zoom comes after the erase, so it frames the given rectangle and not whatever was
        ' drawn before.
        Call SetZoomWindow(xMin, yMin, xMax, yMax)
    End Sub


    ''' <summary>
    ''' Folds the bounding rectangles of all blocks into one rectangle returned through the ByRef
    ''' arguments; for an empty array the outputs keep their starting values, so xMin is
    ''' Double.MaxValue and Xmax is Double.MinValue.
    ''' </summary>
    Public Shared Sub GetZoomWindow(ByVal Objs() As CadLib.GraphicsBlock, ByRef xMin As Double, ByRef yMin As Double, ByRef Xmax As Double, ByRef Ymax As Double)
        ' The maximums start at the most negative double and the minimums at the largest, so the
        ' first block always replaces all four values.
        Dim tXmax As Double = Double.MinValue
        Dim tYmax As Double = Double.MinValue
        Dim tXmin As Double = Double.MaxValue
        Dim tYmin As Double = Double.MaxValue
        For i = 0 To Objs.Length - 1
            Dim tmbr As CadLib.MBRDoubleVar
            tmbr = Objs(i).DblMbr
            If tmbr.XMax > tXmax Then
                tXmax = tmbr.XMax
            End If

            If tmbr.YMax > tYmax Then
                tYmax = tmbr.YMax
            End If

            If tmbr.XMin < tXmin Then
                tXmin = tmbr.XMin
            End If

            If tmbr.YMin < tYmin Then
                tYmin = tmbr.YMin
            End If
        Next
        xMin = tXmin
        yMin = tYmin
        Xmax = tXmax
        Ymax = tYmax
    End Sub

    '设置当前显示范围
    Public Sub SetZoomWindow(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double)
        ' Pads each side by one drawing unit; for example, a window of 0,0 to 100,50 is shown as
        ' -1,-1 to 101,51.
        mxApp.ZoomWindow(xMin - 1, yMin - 1, xMax + 1, yMax + 1)

    End Sub

    ''' <summary>
    ''' Opens the named file through mxService; what is already drawn depends on how that call
    ''' treats the current drawing.
    ''' </summary>
    Public Sub Loadfile(ByVal filename As String)
        mxService.Open(filename)
    End Sub

    Public Function GetCenPt() As CadLib.PointDouble

    End Function

    ''' <summary>
    ''' Erases every entity in the current space; any exception from reading or erasing is reported
    ''' to the user in a message box instead of being rethrown.
    ''' </summary>
    Public Sub Init()
        Dim mxDb As MxDrawDatabase
        mxDb = New MxDrawDatabase()
        Marshal.ReleaseComObject(mxDb)
        Try
            Dim tEntitysObjects As List(Of MxDrawEntity)
            ' Entities are collected into a list first and erased afterwards, so the iteration
            ' over the current space is finished before anything is removed.
            tEntitysObjects = GetAllEntity()
            Dim itEntity As MxDrawEntity
            For Each itEntity In tEntitysObjects
                itEntity.Erase()
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws arcs from both arc arrays before lines from both line arrays; any array may be Nothing
    ''' and is then skipped.
    ''' </summary>
    Public Sub DrawObj(ByVal LineObjs1() As CadLib.PolyLineBlock, ByVal ArcObjs1() As CadLib.ArcBlock, ByVal LineObjs2() As CadLib.PolyLineBlock, ByVal ArcObjs2() As CadLib.ArcBlock)
        If Not ArcObjs1 Is Nothing Then
            For i = 0 To ArcObjs1.Length - 1
                Dim tempt As CadLib.PointDouble
                ' The arc centre is the midpoint of the block's bounding rectangle and the radius
                ' is half its width, the same rule as GetOriginPtByMbr and GetRadiusByMbr.
                tempt = New CadLib.PointDouble(((ArcObjs1(i)).DblMbr.XMax + (ArcObjs1(i)).DblMbr.XMin) / 2, ((ArcObjs1(i)).DblMbr.YMax + (ArcObjs1(i)).DblMbr.YMin) / 2)
                Dim tempRadiu As Double
                tempRadiu = ((ArcObjs1(i)).DblMbr.XMax - (ArcObjs1(i)).DblMbr.XMin) / 2
                Dim tstartAng As Double
                Dim tendAng As Double
                ' Mirroring the stored angles undoes the conversion in the arc ConstructGraphy, so
                ' the arc comes back with its original start and end.
                tstartAng = 360 - ArcObjs1(i).EndAng
                tendAng = 360 - ArcObjs1(i).StartAng
                ' False is converted to the Integer type argument, which makes it 0.
                Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, False)
            Next
        End If
        If Not ArcObjs2 Is Nothing Then
            For i = 0 To ArcObjs2.Length - 1
                Dim tempt As CadLib.PointDouble
                tempt = New CadLib.PointDouble(((ArcObjs2(i)).DblMbr.XMax + (ArcObjs2(i)).DblMbr.XMin) / 2, ((ArcObjs2(i)).DblMbr.YMax + (ArcObjs2(i)).DblMbr.YMin) / 2)
                Dim tempRadiu As Double
                tempRadiu = ((ArcObjs2(i)).DblMbr.XMax - (ArcObjs2(i)).DblMbr.XMin) / 2
                Dim tstartAng As Double
                Dim tendAng As Double
                tstartAng = 360 - ArcObjs2(i).EndAng
                tendAng = 360 - ArcObjs2(i).StartAng
                Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, False)
            Next
        End If
        If Not LineObjs1 Is Nothing Then
            For i = 0 To LineObjs1.Length - 1
                ' Only the first two entries of ps are drawn, as one segment.
                Call DrawLine(LineObjs1(i).ps(0), LineObjs1(i).ps(1), False)
            Next
        End If
        If Not LineObjs2 Is Nothing Then
            For i = 0 To LineObjs2.Length - 1
                Call DrawLine(LineObjs2(i).ps(0), LineObjs2(i).ps(1), False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws one block tagged with the given type; Nothing, and any block type other than
    ''' UnionBlock, PolyLineBlock, EllipseBlock or ArcBlock, draws nothing.
    ''' </summary>
    Public Sub DrawObj(ByVal Obj As CadLib.GraphicsBlock, ByVal type As Integer)
        If Obj Is Nothing Then
            Return
        End If
        If TypeOf Obj Is CadLib.UnionBlock Then
            Dim i As Int32
            Dim tUnionObj As CadLib.UnionBlock = Obj
            Dim tObj As CadLib.GraphicsBlock
            ' The children of a union are read with indices 1 through Count.
            For i = 1 To tUnionObj.data.Count
                tObj = tUnionObj.data.Item(i)
                If TypeOf tObj Is CadLib.PolyLineBlock Then
                    ' Inside a union a PolyLineBlock draws only its first segment, from ps(0) to
                    ' ps(1), unlike the stand-alone case below.
                    Call DrawLine(CType(tObj, CadLib.PolyLineBlock).ps(0), CType(tObj, CadLib.PolyLineBlock).ps(1), type)
                ElseIf TypeOf tObj Is CadLib.ArcBlock Then
                    Dim tempt As CadLib.PointDouble
                    tempt = GetOriginPtByMbr(tObj.DblMbr)
                    Dim tempRadiu As Double
                    tempRadiu = GetRadiusByMbr(tObj.DblMbr)
                    Dim tstartAng As Double
                    Dim tendAng As Double
                    ' Example: a block with StartAng 270 and EndAng 330 is drawn from 30 to 90
                    ' degrees.
                    tstartAng = 360 - CType(tObj, CadLib.ArcBlock).EndAng
                    tendAng = 360 - CType(tObj, CadLib.ArcBlock).StartAng
                    Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, type)
                End If
            Next
            ' Returning here keeps the union from also falling into the per-type branches below.
            Return
        End If

        If TypeOf Obj Is CadLib.PolyLineBlock Then
            Dim j As Int32
            Dim tPolyInts() As CadLib.PointDouble
            Dim tPoly As CadLib.PolyLineBlock = Obj
            tPolyInts = tPoly.ps
            ' Draws one segment for each consecutive pair of points: four points give three lines,
            ' and a single point draws nothing because the loop runs from 0 to -1.
            For j = 0 To tPolyInts.Length - 2
                Call DrawLine(tPolyInts(j), tPolyInts(j + 1), type)
            Next
        ElseIf TypeOf Obj Is CadLib.EllipseBlock Then
            Dim tempt, tempt1 As CadLib.PointDouble
            ' A circle is drawn as a full 0 to 360 degree arc whose radius is half the bounding
            ' width; the height of the rectangle is not used.
            tempt1 = GetOriginPtByMbr(Obj.DblMbr)
            tempt = tempt1
            Dim tempRadiu, tempRadiu1 As Double


            tempRadiu1 = GetRadiusByMbr(Obj.DblMbr)
            tempRadiu = tempRadiu1

            Dim tstartAng As Double
            Dim tendAng As Double
            tstartAng = 0
            tendAng = 360
            Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, type)
        ElseIf TypeOf Obj Is CadLib.ArcBlock Then
            Dim tempt, tempt1 As CadLib.PointDouble
            tempt1 = GetOriginPtByMbr(Obj.DblMbr)
            tempt = tempt1
            Dim tempRadiu, tempRadiu1 As Double


            tempRadiu1 = GetRadiusByMbr(Obj.DblMbr)
            tempRadiu = tempRadiu1
            Dim tstartAng As Double
            Dim tendAng As Double
            ' Same mirroring as the union branch, so the arc's stored angles are turned back into
            ' drawing angles.
            tstartAng = 360 - CType(Obj, CadLib.ArcBlock).EndAng
            tendAng = 360 - CType(Obj, CadLib.ArcBlock).StartAng
            Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, type)
        Else

        End If



    End Sub

    ''' <summary>
    ''' Reads back the type tag written by DrawLine or DrawArc; entities that are neither lines nor
    ''' arcs give 0.
    ''' </summary>
    Public Function GetEntityType(ByVal id As Long) As Integer
        Dim mcEntity As MxDrawMcDbObject
        mcEntity = mxDB.ObjectIdToObject(id)
        Dim nValue As Integer

        If TypeOf mcEntity Is MxDrawLine Then
            CType(mcEntity, MxDrawLine).GetxDataLong(enumProperty.ENTITYTYPE, 0, nValue)
        ElseIf TypeOf mcEntity Is MxDrawArc Then
            CType(mcEntity, MxDrawArc).GetxDataLong(enumProperty.ENTITYTYPE, 0, nValue)
        Else
            Return 0
        End If
        Return nValue
    End Function

    ''' <summary>
    ''' Reads extended data under the given property name and index for lines and arcs; for other
    ''' entities the value stays 0.
    ''' </summary>
    Public Function GetEntityProperty(ByVal id As Long, ByVal propertyName As String, ByVal index As Integer) As String
        Dim mcEntity As MxDrawMcDbObject
        mcEntity = mxDB.ObjectIdToObject(id)
        Dim tvalue As Double = 0
        If TypeOf mcEntity Is MxDrawLine Then
            CType(mcEntity, MxDrawLine).GetxDataLong(propertyName, index, tvalue)
        ElseIf TypeOf mcEntity Is MxDrawArc Then
            CType(mcEntity, MxDrawArc).GetxDataLong(propertyName, index, tvalue)
        End If
        Return tvalue
    End Function

    ''' <summary>
    ''' Converts an object id to an entity with a direct cast, so the id must refer to an entity.
    ''' </summary>
    Public Function GetEntityByid(ByVal id As Long) As MxDrawEntity
        Dim mcEntity As MxDrawMcDbObject
        mcEntity = mxDB.ObjectIdToObject(id)
        Return CType(mcEntity, MxDrawEntity)
    End Function

    Public Function GetGraphyByid(ByVal id As Long) As CadLib.GraphicsBlock
        Dim mcEntity As MxDrawMcDbObject
        mcEntity = mxDB.ObjectIdToObject(id)
        ' The converted block is built from the live entity, so later edits to the entity do not
        ' change the returned block.
        Return GetGraphyByEntity(CType(mcEntity, MxDrawEntity))
    End Function

    Public Sub DeleteObj(ByVal id As Long)
        Dim mcEntity As MxDrawMcDbObject
        mcEntity = mxDB.ObjectIdToObject(id)
        ' Erases the entity from the drawing database at once; the id is not checked before use.
        mcEntity.Erase()
    End Sub

    ''' <summary>
    ''' Each element is drawn with type 0. Only PolyLineBlock and ArcBlock elements are drawn;
    ''' other elements are skipped.
    ''' </summary>
    Public Sub DrawObj(ByVal reCadObj As CadLib.CadCore, ByVal refno As Integer, ByVal Objs() As CadLib.GraphicsBlock)
        If Objs Is Nothing Then
            Return
        End If

        For i = 0 To Objs.Length - 1
            If TypeOf Objs(i) Is CadLib.PolyLineBlock Then
                Dim tempLine As CadLib.PolyLineBlock = Objs(i)
                ' A PolyLineBlock here also draws only its first segment.
                Call DrawLine(tempLine.ps(0), tempLine.ps(1), 0)
            ElseIf TypeOf Objs(i) Is CadLib.ArcBlock Then
                Dim tempArc As CadLib.ArcBlock = Objs(i)
                ' Arcs use the same bounding-rectangle centre, half-width radius and mirrored
                ' angles as the other DrawObj overloads.
                Dim tempt, tempt1 As CadLib.PointDouble
                tempt1 = GetOriginPtByMbr(tempArc.DblMbr)
                tempt = tempt1
                Dim tempRadiu, tempRadiu1 As Double
                tempRadiu1 = GetRadiusByMbr(tempArc.DblMbr)
                tempRadiu = tempRadiu1
                Dim tstartAng As Double
                Dim tendAng As Double
                tstartAng = 360 - tempArc.EndAng
                tendAng = 360 - tempArc.StartAng
                Call DrawArc(tempt, tempRadiu, tstartAng, tendAng, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Angles arrive in degrees and are converted to radians for AddArc; for example, 90 becomes
    ''' π/2.
    ''' </summary>
    Public Sub DrawArc(ByVal Origpt As CadLib.PointDouble, ByVal Radiu As Double, ByVal sAng As Double, ByVal eAng As Double, ByVal type As Integer)
        Dim mxArc As MxDrawArc = mxDB.CurrentSpace.AddArc(Origpt.X, Origpt.Y, Radiu, sAng / 180 * Math.PI, eAng / 180 * Math.PI)
        ' The type is stored as extended data at index 0 under the ENTITYTYPE key, which
        ' GetEntityType reads back.
        mxArc.SetxDataLong(enumProperty.ENTITYTYPE, 0, type)
    End Sub

    Public Sub DrawArc(ByVal Origpt As CadLib.PointDouble, ByVal Radiu As Double, ByVal sAng As Double, ByVal eAng As Double, ByVal type As Integer, ByVal width As Double)
        Dim mxArc As MxDrawArc = mxDB.CurrentSpace.AddArc(Origpt.X, Origpt.Y, Radiu, sAng / 180 * Math.PI, eAng / 180 * Math.PI)
        mxArc.SetxDataLong(enumProperty.ENTITYTYPE, 0, type)
        ' The width variant adds a second value at index 1 under the LineWidth key next to the
        ' type tag.
        mxArc.SetxDataLong(enumProperty.LineWidth, 1, width)
    End Sub


    ''' <summary>
    ''' Adds a line to the current space, using only the x and y of each point, and tags it with the
    ''' type at index 0; the new line is returned so callers can tag or change it further.
    ''' </summary>
    Public Function DrawLine(ByVal startPt As MxDrawPoint, ByVal endPt As MxDrawPoint, ByVal type As Integer) As MxDrawLine
        Dim tMxline As MxDrawLine = mxDB.CurrentSpace.AddLine(startPt.x, startPt.y, endPt.x, endPt.y)
        tMxline.SetxDataLong(enumProperty.ENTITYTYPE, 0, type)
        Return tMxline
    End Function

    ''' <summary>
    ''' Same as the three-argument overload, but also stores the width under LineWidth at index 1.
    ''' </summary>
    Public Function DrawLine(ByVal startPt As MxDrawPoint, ByVal endPt As MxDrawPoint, ByVal type As Integer, ByVal width As Double) As MxDrawLine
        Dim tMxline As MxDrawLine = mxDB.CurrentSpace.AddLine(startPt.x, startPt.y, endPt.x, endPt.y)
        tMxline.SetxDataLong(enumProperty.ENTITYTYPE, 0, type)
        tMxline.SetxDataLong(enumProperty.LineWidth, 1, width)

        Return tMxline
    End Function

    Public Function DrawLine(ByVal startPt As CadLib.PointDouble, ByVal endPt As CadLib.PointDouble, ByVal type As Integer) As MxDrawLine
        ' Converts the CadLib points to MxDraw points and reuses the MxDrawPoint overload, so both
        ' forms tag the same way.
        Return DrawLine(PointDoubleToMxDrawPoint(startPt), PointDoubleToMxDrawPoint(endPt), type)
    End Function

    Public Function DrawLine(ByVal startPt As CadLib.PointDouble, ByVal endPt As CadLib.PointDouble, ByVal type As Integer, ByVal width As Double) As MxDrawLine
        Return DrawLine(PointDoubleToMxDrawPoint(startPt), PointDoubleToMxDrawPoint(endPt), type, width)
    End Function

    ''' <summary>
    ''' Walks the current space with a block table record iterator and collects every entity it
    ''' returns, in iterator order.
    ''' </summary>
    Public Function GetAllEntity() As List(Of MxDrawEntity)
        Dim mxBt As MxDrawBlockTableRecord
        Dim mxBtIter As MxDrawBlockTableRecordIterator
        Dim tEntityObjects As New List(Of MxDrawEntity)
        mxBt = mxDB.CurrentSpace
        mxBtIter = mxBt.NewIterator()
        While Not mxBtIter.Done()
            tEntityObjects.Add(mxBtIter.GetEntity())
            ' Advancing the iterator is what eventually makes Done true; without this step the
            ' loop would never end.
            mxBtIter.Step(True, True)
        End While
        Return tEntityObjects
    End Function

    ''' <summary>
    ''' Converts one entity into a CadLib block: lines become two-point PolyLineBlocks, arcs become
    ''' ArcBlocks, text and mtext become TextObjectBlocks, circles become EllipseBlocks, and
    ''' polylines are rebuilt from the entity list stored under UNIONBLOCKDATA; anything else gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetGraphyByEntity(ByVal entity As MxDrawEntity) As CadLib.GraphicsBlock
        If entity Is Nothing Then
            Return Nothing
        End If
        If TypeOf entity Is MxDrawLine Then
            Dim tline As MxDrawLine = entity
            Dim ptline1, ptline2 As CadLib.PointDouble
            ptline1 = MxDrawPointToPointDouble(tline.StartPoint)
            ptline2 = MxDrawPointToPointDouble(tline.EndPoint)
            Return ConstructGraphy(ptline1, ptline2)
        ElseIf TypeOf entity Is MxDrawArc Then
            Dim tarc As MxDrawArc = entity
            Dim Origpt As CadLib.PointDouble
            Origpt = MxDrawPointToPointDouble(tarc.Center)
            Dim Radiu As Double
            Radiu = tarc.Radius
            ' Radian angles are turned into degrees before the arc constructor mirrors them.
            Return ConstructGraphy(Origpt, Radiu, tarc.StartAngle / Math.PI * 180, tarc.EndAngle / Math.PI * 180)
        ElseIf TypeOf entity Is MxDrawText Then
            Dim tText As MxDrawText = entity
            Dim ttextOrigpt As New CadLib.PointDouble(tText.Position.x, tText.Position.y)
            Dim ContextMin As MxDrawPoint = New MxDrawPoint
            Dim ContextMax As MxDrawPoint = New MxDrawPoint
            tText.GetBoundingBox(ContextMin, ContextMax)
            ' When either bounding corner is Nothing the branch returns nothing, so the function's
            ' result is Nothing.
            If Not ContextMin Is Nothing AndAlso Not ContextMax Is Nothing Then
                Dim tMinPt As New CadLib.PointDouble(ContextMin.x, ContextMin.y)
                Dim tMaxPt As New CadLib.PointDouble(ContextMax.x, ContextMax.y)
                Dim tradian As Double = tText.Rotation
                Dim titemAngle As Double
                ' Rotation in radians becomes degrees and is shifted into 0 up to 360; for
                ' example, -π/2 gives -90 and then 270, and 360 itself becomes 0.
                titemAngle = tradian * 180 / Math.PI
                If titemAngle < 0 Then
                    titemAngle += 360
                ElseIf (titemAngle >= 360 OrElse (Math.Abs(titemAngle - 360) < 0.01)) Then
                    titemAngle -= 360
                End If
                Dim tTextStr As String = tText.TextString
                ' Text size is always 100 here, and the Double angle is converted to the Integer
                ' parameter of ConstructGraphy.
                Return ConstructGraphy(tTextStr, ttextOrigpt, tMaxPt, tMinPt, 100, titemAngle)
            End If

        ElseIf TypeOf entity Is MxDrawMText Then
            Dim tText As MxDrawMText = entity
            Dim ttextOrigpt As New CadLib.PointDouble(tText.Location.x, tText.Location.y)
            Dim ContextMin As MxDrawPoint = New MxDrawPoint
            Dim ContextMax As MxDrawPoint = New MxDrawPoint
            tText.GetBoundingBox(ContextMin, ContextMax)
            If Not ContextMin Is Nothing AndAlso Not ContextMax Is Nothing Then
                Dim tMinPt As New CadLib.PointDouble(ContextMin.x, ContextMin.y)
                Dim tMaxPt As New CadLib.PointDouble(ContextMax.x, ContextMax.y)
                Dim tradian As Double = tText.Rotation
                Dim titemAngle As Double
                titemAngle = tradian * 180 / Math.PI
                If titemAngle < 0 Then
                    titemAngle += 360
                ElseIf (titemAngle >= 360 OrElse (Math.Abs(titemAngle - 360) < 0.01)) Then
                    titemAngle -= 360
                End If
                Dim tTextStr As String = tText.Contents
                ' Mtext takes its insertion point from Location and its string from Contents;
                ' everything else matches the single-line text branch.
                Return ConstructGraphy(tTextStr, ttextOrigpt, tMaxPt, tMinPt, 100, titemAngle)
            End If
        ElseIf TypeOf entity Is MxDrawPolyline Then
            ' A polyline is turned into a block only when it carries UNIONBLOCKDATA; without it
            ' the result is Nothing.
            Dim tResbuf As MxDrawResbuf = entity.GetProp(enumProperty.UNIONBLOCKDATA)
            If tResbuf Is Nothing Then
                Return Nothing
            End If
            Dim tUnionBlock As New CadLib.UnionBlock
            For i = 0 To tResbuf.Count - 1
                Dim tmpobj = tResbuf.AtObject(i)
                If tmpobj Is Nothing Then
                    Continue For
                End If
                Dim tentity As MxDrawEntity = CType(tmpobj, MxDrawEntity)
                ' Each stored object is converted recursively, and children that cannot be
                ' converted are left out of the union.
                Dim tbaseObj As CadLib.GraphicsBlock = GetGraphyByEntity(tentity)
                If Not tbaseObj Is Nothing Then
                    tUnionBlock.data.Add(tbaseObj)
                End If
            Next
            ' The union's rectangle covers only its PolyLineBlock and ArcBlock children; see
            ' SetUnionDblMbr.
            SetUnionDblMbr(tUnionBlock)
            Return tUnionBlock
        ElseIf TypeOf entity Is MxDrawCircle Then
            Dim tCircle As MxDrawCircle = entity
            ' A circle centred exactly at the origin, or one with a radius of zero or less, gives
            ' Nothing from ConstructGraphyCircle.
            Return ConstructGraphyCircle(New CadLib.PointDouble(tCircle.Center.x, tCircle.Center.y), tCircle.Radius)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function ExplodeEntity(ByVal entityObj As MxDrawPolyline) As MxDrawEntity()
        ' Reads the same UNIONBLOCKDATA property that GetGraphyByEntity uses for polylines and
        ' returns Nothing when it is absent.
        Dim tres As MxDrawResbuf = entityObj.GetProp(enumProperty.UNIONBLOCKDATA)
        If tres Is Nothing Then
            Return Nothing
        End If
        Dim tEntityList As New List(Of MxDrawEntity)
        For i = 0 To tres.Count - 1
            Dim tmpobj = tres.AtObject(i)
            If tmpobj Is Nothing Then
                Continue For
            End If
            Dim tentity As MxDrawEntity = CType(tmpobj, MxDrawEntity)
            If TypeOf tentity Is MxDrawLine Then

            End If
        Next
        ' The resbuf's COM reference is released before the array is returned.
        Marshal.ReleaseComObject(tres)
        Return tEntityList.ToArray()
    End Function


    Public Shared Function ConstructGraphyCircle(ByVal OrignPt As CadLib.PointDouble, ByVal Radius As Double) As CadLib.GraphicsBlock
        ' A centre of exactly 0,0 is treated as having no circle.
        If OrignPt.X = 0 AndAlso OrignPt.Y = 0 Then
            Return Nothing
        End If
        If (Radius <= 0) Then
            Return Nothing
        End If

        ' The circle is stored as an EllipseBlock whose rectangle is a square of side twice the
        ' radius; for centre 10,10 and radius 3 it spans 7,7 to 13,13.
        Dim tGraph As New CadLib.EllipseBlock
        tGraph.DblMbr.XMin = OrignPt.X - Radius
        tGraph.DblMbr.YMin = OrignPt.Y - Radius
        tGraph.DblMbr.XMax = OrignPt.X + Radius
        tGraph.DblMbr.YMax = OrignPt.Y + Radius
        Return tGraph
    End Function


    ''' <summary>
    ''' Puts every non-Nothing block into a new UnionBlock and computes its rectangle; a Nothing
    ''' array gives an empty union.
    ''' </summary>
    Public Shared Function ConstructGraphy(ByVal Objs() As CadLib.GraphicsBlock) As CadLib.GraphicsBlock

        Dim tGraph As New CadLib.UnionBlock

        If Not Objs Is Nothing Then
            For i = 0 To Objs.Length - 1
                If Objs(i) Is Nothing Then
                    Continue For
                End If
                tGraph.data.Add(Objs(i))
            Next
        End If
        SetUnionDblMbr(tGraph)

        Return tGraph
    End Function

    ''' <summary>
    ''' Sets the union's rectangle to the extent of its PolyLineBlock and ArcBlock children only;
    ''' other child types do not widen it.
    ''' </summary>
    Public Shared Sub SetUnionDblMbr(ByRef unionObj As CadLib.UnionBlock)

        Dim tBlock As CadLib.UnionBlock = unionObj
        Dim tMbr As New CadLib.MBRDoubleVar
        ' With no qualifying children the rectangle keeps these starting values, so XMin is larger
        ' than XMax.
        tMbr.XMin = Double.MaxValue
        tMbr.YMin = Double.MaxValue
        tMbr.XMax = Double.MinValue
        tMbr.YMax = Double.MinValue
        Dim tObj As CadLib.GraphicsBlock
        For Each tObj In tBlock.data
            If tObj Is Nothing Then
                Continue For
            End If
            ' Or evaluates both TypeOf tests; the result is the same as OrElse.
            If TypeOf tObj Is CadLib.PolyLineBlock Or TypeOf tObj Is CadLib.ArcBlock Then
                If tMbr.XMin > tObj.DblMbr.XMin Then
                    tMbr.XMin = tObj.DblMbr.XMin
                End If
                If tMbr.XMax < tObj.DblMbr.XMax Then
                    tMbr.XMax = tObj.DblMbr.XMax
                End If
                If tMbr.YMin > tObj.DblMbr.YMin Then
                    tMbr.YMin = tObj.DblMbr.YMin
                End If
                If tMbr.YMax < tObj.DblMbr.YMax Then
                    tMbr.YMax = tObj.DblMbr.YMax
                End If
            Else

            End If
        Next
        tBlock.DblMbr = tMbr
    End Sub


    ''' <summary>
    ''' Treats a polyline as a straight line when its ends are more than 2 units apart and every
    ''' vertex up to the second-last has no bulge and lies within 1 unit of the line through its
    ''' ends.
    ''' </summary>
    Public Shared Function PolyLineIsLine(ByVal pl As MxDrawPolyline) As Boolean
        Dim startpt As MxDrawPoint = pl.GetStartPoint
        Dim endpt As MxDrawPoint = pl.GetEndPoint
        ' A polyline that closes on itself, with ends within 2 units, is never a line.
        If startpt.IsEqualTo(endpt, 2) Then
            Return False
        End If
        ' The last vertex is not checked; it is the end point and lies on the line by
        ' construction.
        For i = 0 To pl.NumVerts - 2 Step 1
            If pl.GetBulgeAt(i) <> 0 Then
                Return False
            End If
            If Not IsPtOnLine(pl.GetPointAt(i), startpt, endpt) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' A point counts as on the line when its distance from GetPtToLine is no more than precision,
    ''' which defaults to one drawing unit.
    ''' </summary>
    Public Shared Function IsPtOnLine(ByVal pt As MxDrawPoint, ByVal linePt1 As MxDrawPoint, ByVal linePt2 As MxDrawPoint, Optional ByVal precision As Double = 1.0) As Boolean
        Dim dis As Double
        dis = GetPtToLine(linePt1, linePt2, pt)
        If dis > precision Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Returns the distance from pt to the infinite line through the two points; lines within one
    ''' unit of vertical or horizontal use the plain x or y difference.
    ''' </summary>
    Public Shared Function GetPtToLine(ByVal Linept1 As MxDrawPoint, ByVal Linept2 As MxDrawPoint, ByVal pt As MxDrawPoint) As Double
        If Math.Abs(Linept1.x - Linept2.x) < 1 Then
            Return Math.Abs(pt.x - Linept1.x)
        ElseIf Math.Abs(Linept1.y - Linept2.y) < 1.0 Then
            Return Math.Abs(pt.y - Linept1.y)
        End If
        Dim tA As Double
        Dim tB As Double
        tA = Linept1.y - Linept2.y
        tB = Linept1.x - Linept2.x
        Return Math.Abs(tA * pt.x - tB * pt.y - tA * Linept1.x + tB * Linept1.y) / Math.Sqrt(tA * tA + tB * tB)
    End Function

    ''' <summary>
    ''' Builds the two corner points from the rectangle and defers to the MxDrawPoint overload.
    ''' </summary>
    Public Function GetGraphicsBlockByCorssing(ByVal mbr As CadLib.MBRVar) As List(Of CadLib.GraphicsBlock)
        Dim p1 As MxDrawPoint = New MxDrawPoint
        p1.x = mbr.XMin
        p1.y = mbr.YMin
        Dim p2 As MxDrawPoint = New MxDrawPoint
        p2.x = mbr.XMax
        p2.y = mbr.YMax
        Return GetGraphicsBlockByCorssing(p1, p2)
    End Function
    ''' <summary>
    ''' Uses the corners as given, with no reordering or padding, unlike GetEntityByCorssing.
    ''' </summary>
    Public Function GetGraphicsBlockByCorssing(ByVal minPt As MxDrawPoint, ByVal endPt As MxDrawPoint) As List(Of CadLib.GraphicsBlock)
        Dim tTmpSel As MxDrawSelectionSet = New MxDrawSelectionSet
        tTmpSel.Select(MCAD_McSelect.mcSelectionSetCrossing, minPt, endPt, Nothing)
        Dim tGraphicsBlock As List(Of CadLib.GraphicsBlock) = New List(Of CadLib.GraphicsBlock)
        ' An empty selection gives Nothing, while a selection whose entities all fail to convert
        ' gives an empty list.
        If tTmpSel.Count = 0 Then
            Return Nothing
        End If
        For i As Integer = 0 To tTmpSel.Count - 1
            Dim tEntity = GetGraphyByEntity(tTmpSel.Item(i))
            If tEntity Is Nothing Then
                Continue For
            End If
            tGraphicsBlock.Add(tEntity)
        Next
        Return tGraphicsBlock
    End Function

    ''' <summary>
    ''' Puts the two corners into min and max order and then widens the box by 5 units on every
    ''' side; for example, 10,20 and 4,8 become -1,3 and 15,25.
    ''' </summary>
    Public Sub GetMinPtMaxPt(ByRef starpt As MxDrawPoint, ByRef endPt As MxDrawPoint)
        Dim ttemstarPt As MxDrawPoint = New MxDrawPoint
        Dim ttemendPt As MxDrawPoint = New MxDrawPoint
        If starpt.x < endPt.x Then
            ttemstarPt.x = starpt.x
        Else
            ttemstarPt.x = endPt.x
        End If
        If starpt.y < endPt.y Then
            ttemstarPt.y = starpt.y
        Else
            ttemstarPt.y = endPt.y
        End If


        If starpt.x > endPt.x Then
            ttemendPt.x = starpt.x
        Else
            ttemendPt.x = endPt.x
        End If
        If starpt.y > endPt.y Then
            ttemendPt.y = starpt.y
        Else
            ttemendPt.y = endPt.y
        End If

        ' New point objects are assigned, so the caller's variables now refer to fresh points and
        ' the original objects are not changed.
        starpt = ttemstarPt
        endPt = ttemendPt

        starpt.x -= 5
        starpt.y -= 5

        endPt.x += 5
        endPt.y += 5
    End Sub

    ''' <summary>
    ''' Because minPt and endPt are ByVal, the reordering and padding in GetMinPtMaxPt change only
    ''' the local copies of the references and not the caller's points.
    ''' </summary>
    Public Function GetEntityByCorssing(ByVal minPt As MxDrawPoint, ByVal endPt As MxDrawPoint) As List(Of MxDrawEntity)
        GetMinPtMaxPt(minPt, endPt)
        Dim tTmpSel As MxDrawSelectionSet = New MxDrawSelectionSet
        tTmpSel.Select(MCAD_McSelect.mcSelectionSetCrossing, minPt, endPt, Nothing)
        ' An empty selection gives Nothing, not an empty list.
        If tTmpSel.Count = 0 Then
            Return Nothing
        End If
        Dim ttmpList As List(Of MxDrawEntity) = New List(Of MxDrawEntity)
        For i As Integer = 0 To tTmpSel.Count - 1 Step 1
            ttmpList.Add(tTmpSel.Item(i))
        Next
        Return ttmpList
    End Function

    Public Function EntityIdToEntity(ByVal entityId As Long) As MxDrawEntity
        ' Same cast as GetEntityByid, so the id must refer to an entity.
        Return CType(mxDB.ObjectIdToObject(entityId), MxDrawEntity)
    End Function

    ''' <summary>
    ''' Converts the CadLib points and reuses the MxDrawPoint overload, so the corners are reordered
    ''' and padded there.
    ''' </summary>
    Public Function GetEntityByCorssing(ByVal minPt As CadLib.PointDouble, ByVal endPt As CadLib.PointDouble) As List(Of MxDrawEntity)
        Dim min As MxDrawPoint = New MxDrawPoint
        min.x = minPt.X
        min.y = minPt.Y
        Dim max As MxDrawPoint = New MxDrawPoint
        max.x = endPt.X
        max.y = endPt.Y
        Return GetEntityByCorssing(min, max)
    End Function

    ''' <summary>
    ''' Only x and y are copied; z is left at its default.
    ''' </summary>
    Public Shared Function PointDoubleToMxDrawPoint(ByVal pt As CadLib.PointDouble) As MxDrawPoint
        Dim tPt As MxDrawPoint = New MxDrawPoint
        tPt.x = pt.X
        tPt.y = pt.Y
        Return tPt
    End Function
    Public Shared Function MxDrawPointToPointDouble(ByVal pt As MxDrawPoint) As CadLib.PointDouble
        Dim tPt As CadLib.PointDouble = New CadLib.PointDouble(pt.x, pt.y)
        Return tPt
    End Function

    ''' <summary>
    ''' The centre of an arc or circle block is the midpoint of its bounding rectangle.
    ''' </summary>
    Public Shared Function GetOriginPtByMbr(ByVal mbr As CadLib.MBRDoubleVar) As CadLib.PointDouble
        Dim tPt As New CadLib.PointDouble
        tPt.X = (mbr.XMax + mbr.XMin) / 2
        tPt.Y = (mbr.YMax + mbr.YMin) / 2
        Return tPt
    End Function

    ''' <summary>
    ''' The radius is half the rectangle's width; the height is not used, which assumes a square
    ''' rectangle as the constructors here build.
    ''' </summary>
    Public Shared Function GetRadiusByMbr(ByVal mbr As CadLib.MBRDoubleVar) As Double
        Dim tempdis As Double = 0.0

        tempdis = (mbr.XMax - mbr.XMin) / 2
        Return tempdis
    End Function

    ''' <summary>
    ''' Builds a one-segment PolyLineBlock holding exactly two points, with its rectangle taken from
    ''' those points.
    ''' </summary>
    Public Shared Function ConstructGraphy(ByVal pt1 As CadLib.PointDouble, ByVal pt2 As CadLib.PointDouble) As CadLib.GraphicsBlock
        Dim tobj As CadLib.GraphicsBlock = Nothing
        Dim tpolyObj As New CadLib.PolyLineBlock
        tpolyObj.ps = New CadLib.PointDouble(1) {}

        tpolyObj.ps(0) = pt1
        tpolyObj.ps(1) = pt2
        SetDblMbr(tpolyObj.ps, tpolyObj.DblMbr)
        tobj = tpolyObj
        Return tobj
    End Function

    ''' <summary>
    ''' Builds a text block anchored at pt, with its rectangle taken straight from the given corners
    ''' rather than derived from size or angle.
    ''' </summary>
    Public Shared Function ConstructGraphy(ByVal txt As String, ByVal pt As CadLib.PointDouble, ByVal maxPt As CadLib.PointDouble, ByVal minpt As CadLib.PointDouble, ByVal fontsize As Integer, ByVal Angle As Integer) As CadLib.GraphicsBlock

        Dim tobj As CadLib.GraphicsBlock = Nothing
        Dim ttextObj As New CadLib.TextObjectBlock

        ttextObj.Angle = Angle
        ttextObj.TextSize = fontsize
        ttextObj.TextStr = txt
        ttextObj.X = pt.X
        ttextObj.Y = pt.Y


        ttextObj.DblMbr.XMax = maxPt.X
        ttextObj.DblMbr.YMax = maxPt.Y
        ttextObj.DblMbr.XMin = minpt.X
        ttextObj.DblMbr.YMin = minpt.Y
        tobj = ttextObj
        Return tobj
    End Function

    ''' <summary>
    ''' Converts an arc given in drawing angles (degrees) into an ArcBlock with mirrored angles and
    ''' a full-circle bounding square; a radius of zero or less gives Nothing.
    ''' </summary>
    Public Shared Function ConstructGraphy(ByVal OrignPt As CadLib.PointDouble, ByVal Radius As Double, ByVal StartAng As Double, ByVal EndAng As Double) As CadLib.GraphicsBlock
        If (Radius <= 0) Then
            Return Nothing
        End If

        Dim tGraph As New CadLib.ArcBlock
        ' A wrapping arc is unwrapped: if StartAng is 360 or more it is reduced, otherwise EndAng
        ' is raised; for example, 300 to 60 becomes 300 to 420.
        If (EndAng < StartAng) Then
            If (StartAng >= 360) Then
                StartAng -= 360
            Else
                EndAng += 360
            End If
        End If
        ' Mirroring turns 300 to 420 into StartAng -60 and EndAng 60, and DrawObj turns these back
        ' into 300 to 420.
        tGraph.StartAng = 360 - EndAng
        tGraph.EndAng = 360 - StartAng
        ' The rectangle always covers the whole circle, not just the arc's own extent.
        tGraph.DblMbr.XMin = OrignPt.X - Radius
        tGraph.DblMbr.YMin = OrignPt.Y - Radius
        tGraph.DblMbr.XMax = OrignPt.X + Radius
        tGraph.DblMbr.YMax = OrignPt.Y + Radius
        Return tGraph
    End Function

    ''' <summary>
    ''' Sets the rectangle to the extent of the points; Nothing or an empty array gives an all-zero
    ''' rectangle.
    ''' </summary>
    Public Shared Sub SetDblMbr(ByVal ps() As CadLib.PointDouble, ByRef DblMbr As CadLib.MBRDoubleVar)
        If ps Is Nothing OrElse ps.Length < 1 Then
            DblMbr.XMax = 0
            DblMbr.XMin = 0
            DblMbr.YMax = 0
            DblMbr.YMin = 0
            Return
        End If
        ' Starting from the first point, not from sentinels, means a single point gives a
        ' zero-size rectangle at that point.
        DblMbr.XMin = ps(0).X
        DblMbr.XMax = ps(0).X
        DblMbr.YMin = ps(0).Y
        DblMbr.YMax = ps(0).Y
        For i = 1 To ps.Length - 1
            If (DblMbr.XMin > ps(i).X) Then
                DblMbr.XMin = ps(i).X
            End If
            If (DblMbr.XMax < ps(i).X) Then
                DblMbr.XMax = ps(i).X
            End If
            If (DblMbr.YMin > ps(i).Y) Then
                DblMbr.YMin = ps(i).Y
            End If
            If (DblMbr.YMax < ps(i).Y) Then
                DblMbr.YMax = ps(i).Y
            End If
        Next
    End Sub

End Class
