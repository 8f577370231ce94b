' Static helpers that query and move entities in an MxDraw drawing. Most of them build an
' MxDrawResbuf filter from layer, entity type, block name or extended data, run an
' MxDrawSelectionSet in one mode (whole drawing, user pick, point, rectangle, polygon), and copy
' the hits into an array or list. Overloads that build their own filter release it once the
' selection has run. Overloads that take a resbuf parameter leave it to the caller. A second group
' turns horizontal and vertical line work into table cell bounds and cell text, and a third writes
' entities to DWG files or merges a DWG into a control under a name prefix.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Namespace MxGraphic
   Public Class GraphicFilter
      ''' <summary>
      ''' Collects every block reference in the drawing, optionally narrowed by block name and
      ''' layer, and can drop hidden entities through the shared GetAllEntity overload. Blank or
      ''' whitespace-only names add no criterion, so passing nothing returns every INSERT in the
      ''' drawing.
      ''' </summary>
      Public Shared Function GetAllBlock(blockName As String, Optional layerName As String = Nothing, Optional onlyVisible As Boolean = False) As MxDrawBlockReference()
         Dim filter = New MxDrawResbuf()
         ' Code 5020 is the entity-type criterion in every filter in this file (paired with names
         ' such as INSERT and TEXT). Code 2 below carries the block name and code 8 the layer
         ' name.
         filter.AddStringEx("INSERT", 5020)

         If Not String.IsNullOrWhiteSpace(blockName) Then filter.AddStringEx(blockName, 2)
         If Not String.IsNullOrWhiteSpace(layerName) Then filter.AddStringEx(layerName, 8)

         Dim allEntitys As MxDrawEntity() = GetAllEntity(filter, onlyVisible)

         ' The selection has already been copied into managed entity references, so the filter can
         ' be released here. It must not be used after this call.
         Marshal.ReleaseComObject(filter)

         ' The cast relies on the INSERT type criterion above, which admits only block references
         ' into the result.
         Return allEntitys.Cast(Of MxDrawBlockReference)().ToArray()
      End Function

      ''' <summary>
      ''' Returns aligned and rotated dimensions, optionally limited by layer. DimsionName is added
      ''' under the entity-type code 5020, not as a name, so it further restricts the entity type
      ''' before the dimension test below runs.
      ''' </summary>
      Public Shared Function GetAllDimsion(DimsionName As String, Optional layerName As String = Nothing, Optional onlyVisible As Boolean = False) As MxDrawDimension()
         Dim rbfFilter As MxDrawResbuf = Nothing

         ' Uses IsNullOrEmpty, so a whitespace-only layer name still becomes a criterion (trimmed
         ' to an empty string), unlike GetAllBlock, which ignores it.
         If Not String.IsNullOrEmpty(layerName) Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName.Trim(), 8)
         End If
         If Not String.IsNullOrEmpty(DimsionName) Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(DimsionName, 5020)
         End If

         ' With neither argument given, the filter stays Nothing and every entity in the drawing
         ' is fetched and then tested one by one.
         Dim ents As MxDrawEntity() = GetAllEntity(rbfFilter, onlyVisible)

         Dim lstDim As New List(Of IMxDrawEntity)()
         For i As Integer = 0 To ents.Count - 1
            Dim ent As IMxDrawEntity = ents(i)
            ' Only these two Dxf0 type names are kept, so other dimension kinds never appear in
            ' the result even if DimsionName would admit them.
            If ent.Dxf0 = "ALIGNEDDIMENSION" OrElse ent.Dxf0 = "ROTATEDDIMENSION" Then lstDim.Add(ent)
         Next

         ' Released only when this method created the resbuf. The Nothing case has nothing to
         ' release.
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)

         Return lstDim.Cast(Of MxDrawDimension)().ToArray()
      End Function

      ''' <summary>
      ''' String-based front end to the resbuf overload. The layer criterion (trimmed) and the type
      ''' criterion are each added only when non-empty. The resbuf is created lazily, so no filter
      ''' object exists when both are empty.
      ''' </summary>
      Public Shared Function GetAllEntity(Optional layerName As String = "", Optional entityType As String = Nothing, Optional onlyVisible As Boolean = False) As MxDrawEntity()
         Dim rbfFilter As MxDrawResbuf = Nothing

         If Not String.IsNullOrEmpty(layerName) Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName.Trim(), 8)
         End If
         If Not String.IsNullOrEmpty(entityType) Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If

         ' The shared overload never releases the filter, so this method releases the one it made
         ' right after the selection.
         Dim entities As MxDrawEntity() = GetAllEntity(rbfFilter, onlyVisible)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)

         Return entities
      End Function

      ''' <summary>
      ''' Runs AllSelect with the caller's filter and returns the hits. An empty selection gives a
      ''' zero-length array rather than Nothing. The caller keeps ownership of rbfFilter.
      ''' </summary>
      Public Shared Function GetAllEntity(rbfFilter As MxDrawResbuf, Optional onlyVisible As Boolean = False) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         selSet.AllSelect(rbfFilter)

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            If onlyVisible Then
               ' Names of layers that are off or frozen. Entities on them are treated as hidden
               ' even when their own Visible flag is set.
               Dim layerNames = New HashSet(Of String)()
               ' The layer table is read from the database of the first selected entity, which is
               ' safe to index because the empty case returned above.
               Dim layerIter = selSet.Item(0).Database.GetLayerTable().NewIterator()
               While Not layerIter.Done()
                  Dim layer = layerIter.GetRecord()
                  If layer.IsOff OrElse layer.IsFrozen Then layerNames.Add(layer.Name)

                  layerIter.Step()
               End While

               Dim visibleEntities = New List(Of MxDrawEntity)(selSet.Count)
               For i As Integer = 0 To selSet.Count - 1
                  Dim ent = selSet.Item(i)
                  ' The HashSet uses the default case-sensitive string comparer, so an entity
                  ' layer that differs from the table name only in case is not excluded.
                  If ent.Visible AndAlso Not layerNames.Contains(ent.Layer) Then
                     Dim rect = ent.GetBoundingBox2()

                     ' An entity whose bounding box comes back as Nothing is also left out. So
                     ' only entities that are visible, on a shown layer and with a bounding box
                     ' reach the result.
                     If rect IsNot Nothing Then visibleEntities.Add(ent)
                  End If
               Next

               Return visibleEntities.ToArray()

            Else
               Dim allEntities = New MxDrawEntity(selSet.Count - 1) {}
               ' Filled from the last index down, but each entity keeps its selection index, so
               ' the order matches the selection set.
               For i As Integer = selSet.Count - 1 To 0 Step -1
                  allEntities(i) = selSet.Item(i)
               Next

               Return allEntities
            End If
         End If
      End Function

      ''' <summary>
      ''' Lets the user pick block references interactively, with the selection limited to INSERT
      ''' entities plus optional block-name and layer criteria. Returns an empty array when nothing
      ''' is picked.
      ''' </summary>
      Public Shared Function GetBlockByUser(blockName As String, Optional layerName As String = "") As MxDrawBlockReference()
         Dim filter = New MxDrawResbuf()
         filter.AddStringEx("INSERT", 5020)

         If Not String.IsNullOrWhiteSpace(blockName) Then filter.AddStringEx(blockName, 2)
         If Not String.IsNullOrWhiteSpace(layerName) Then filter.AddStringEx(layerName, 8)

         Dim selSet = New MxDrawSelectionSet()
         ' User selection runs inside this call. The filter is released only after the pick
         ' completes.
         selSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, filter)

         Marshal.ReleaseComObject(filter)

         If selSet.Count = 0 Then
            Return New MxDrawBlockReference(-1) {}
         Else
            Dim blocks = New MxDrawBlockReference(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               ' The INSERT type criterion is what lets every picked item be cast directly to a
               ' block reference.
               blocks(i) = CType(selSet.Item(i), MxDrawBlockReference)
            Next

            Return blocks
         End If
      End Function

      ''' <summary>
      ''' Interactive pick limited to aligned and rotated dimensions. Both type names go into one
      ''' resbuf under code 5020. An extra entityType is appended to the same list, and how the
      ''' control combines repeated codes decides what it adds.
      ''' </summary>
      Public Shared Function GetDimensionEntityByUser(Optional entityType As String = "", Optional layerName As String = "") As MxDrawDimension()
         Dim filter = New MxDrawResbuf()
         filter.AddStringEx("ALIGNEDDIMENSION", 5020)
         filter.AddStringEx("ROTATEDDIMENSION", 5020)

         If Not String.IsNullOrWhiteSpace(entityType) Then filter.AddStringEx(entityType, 5020)
         If Not String.IsNullOrWhiteSpace(layerName) Then filter.AddStringEx(layerName, 8)

         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, filter)

         Marshal.ReleaseComObject(filter)

         If selSet.Count = 0 Then
            Return New MxDrawDimension(-1) {}
         Else
            Dim dimensions = New MxDrawDimension(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               ' Direct cast of each picked item. It holds as long as the type criteria admit only
               ' dimension entities.
               dimensions(i) = CType(selSet.Item(i), MxDrawDimension)
            Next

            Return dimensions
         End If
      End Function

      ''' <summary>
      ''' Interactive pick with a caller-supplied filter that this method does not release. It
      ''' returns Nothing when the command's exit state is neither Blank nor Enter, and an empty
      ''' array when the user ends the pick normally with nothing chosen. Callers must test for
      ''' both.
      ''' </summary>
      Public Shared Function GetEntityByUser(mxCad As AxMxDrawXLib.AxMxDrawX, rbfFilter As MxDrawResbuf, Optional loopSelect As Boolean = True) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         If loopSelect Then
            selSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, rbfFilter)
         Else
            ' The non-loop branch passes the raw mode value 30 in place of the user-select mode.
            ' The caller chooses between the two through loopSelect.
            selSet.Select(CType(30, MCAD_McSelect), Nothing, Nothing, rbfFilter)
         End If

         ' The exit state is read after the selection returns, so it reflects how the user ended
         ' this pick.
         Dim exitState As MxExitState = MxCustomMethod.GetExitCommandState(mxCad)
         If exitState <> MxExitState.Blank AndAlso exitState <> MxExitState.Enter Then Return Nothing

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim entities = New MxDrawEntity(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               entities(i) = selSet.Item(i)
            Next

            Return entities
         End If
      End Function

      ''' <summary>
      ''' Interactive pick with optional type and layer criteria. The resbuf is always created, even
      ''' when it stays empty, and it is always released after the pick.
      ''' </summary>
      Public Shared Function GetEntityByUser(Optional entityType As String = "", Optional layerName As String = "") As MxDrawEntity()
         Dim filter = New MxDrawResbuf()
         If Not String.IsNullOrWhiteSpace(entityType) Then filter.AddStringEx(entityType, 5020)
         If Not String.IsNullOrWhiteSpace(layerName) Then filter.AddStringEx(layerName, 8)

         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, filter)

         Marshal.ReleaseComObject(filter)

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim entities = New MxDrawEntity(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               entities(i) = selSet.Item(i)
            Next

            Return entities
         End If
      End Function

      ''' <summary>
      ''' One user pick split into three outputs by Dxf0: aligned or rotated dimensions, INSERT
      ''' block references, and everything else in textEntities (not only text). textEntities is
      ''' always assigned. Blocks and Dimensions are assigned only when their flag is True and
      ''' otherwise keep whatever the caller passed in.
      ''' </summary>
      Public Shared Sub GetSelectEntityByUser(ByRef textEntities As MxDrawEntity(), ByRef Blocks As MxDrawBlockReference(), ByRef Dimensions As MxDrawDimension(), Optional entityType As String = "", Optional layerName As String = "", Optional GetBlock As Boolean = False, Optional GetDimension As Boolean = False)
         Dim filter = New MxDrawResbuf()

         If Not String.IsNullOrWhiteSpace(entityType) Then filter.AddStringEx(entityType, 5020)
         If Not String.IsNullOrWhiteSpace(layerName) Then filter.AddStringEx(layerName, 8)

         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(MCAD_McSelect.mcSelectionSetUserSelect, Nothing, Nothing, filter)

         Marshal.ReleaseComObject(filter)

         Dim textEntityList = New List(Of MxDrawEntity)()
         Dim blockList = New List(Of IMxDrawEntity)()
         Dim dimensionList = New List(Of IMxDrawEntity)()

         For entIndex As Integer = 0 To selSet.Count - 1
            Dim ent As IMxDrawEntity = selSet.Item(entIndex)

            ' Dimensions are tested first, then INSERT. Any other type falls through to the
            ' general list.
            If ent.Dxf0 = "ALIGNEDDIMENSION" OrElse ent.Dxf0 = "ROTATEDDIMENSION" Then
               dimensionList.Add(ent)
            ElseIf ent.Dxf0 = "INSERT" Then
               blockList.Add(ent)
            Else
               textEntityList.Add(CType(ent, MxDrawEntity))
            End If
         Next

         If textEntityList.Count = 0 Then
            ' An empty array literal rather than Nothing, so callers can loop over the result
            ' without a null check.
            textEntities = {}
         Else
            textEntities = New MxDrawEntity(textEntityList.Count - 1) {}
            For textIndex As Integer = 0 To textEntityList.Count - 1
               textEntities(textIndex) = textEntityList(textIndex)
            Next
         End If

         ' When GetBlock is False the block references found above are discarded and the ByRef
         ' argument is left untouched.
         If GetBlock Then
            If blockList.Count = 0 Then
               Blocks = {}
            Else
               Dim blockArray = New MxDrawBlockReference(blockList.Count - 1) {}
               For blockIndex As Integer = 0 To blockList.Count - 1
                  blockArray(blockIndex) = CType(blockList(blockIndex), MxDrawBlockReference)
               Next

               Blocks = blockArray
            End If
         End If

         ' Same rule as for blocks: Dimensions changes only when GetDimension is True.
         If GetDimension Then
            If dimensionList.Count = 0 Then
               Dimensions = {}
            Else
               Dim dimensionArray = New MxDrawDimension(dimensionList.Count - 1) {}
               For dimsion As Integer = 0 To dimensionList.Count - 1
                  dimensionArray(dimsion) = CType(dimensionList(dimsion), MxDrawDimension)
               Next

               Dimensions = dimensionArray
            End If
         End If
      End Sub

      ''' <summary>
      ''' Finds entities at a point. With offset 0 it uses a point selection, otherwise a crossing
      ''' square of half-width offsetValue around the point. The optional layer and type criteria go
      ''' into a resbuf this method creates and releases.
      ''' </summary>
      Public Shared Function GetEntityByPoint1(filterPoint As MxDrawPoint, Optional offsetValue As Double = 0, Optional layerName As String = "", Optional entityType As String = Nothing) As MxDrawEntity()
         Dim selectEntitys = New MxDrawSelectionSet()
         Dim rbfFilterParam As MxDrawResbuf = Nothing
         If Not String.IsNullOrWhiteSpace(layerName) Then
            rbfFilterParam = New MxDrawResbuf()
            rbfFilterParam.AddStringEx(layerName, 8)
         End If
         If Not String.IsNullOrWhiteSpace(entityType) Then
            If rbfFilterParam Is Nothing Then rbfFilterParam = New MxDrawResbuf()
            rbfFilterParam.AddStringEx(entityType, 5020)
         End If

         If offsetValue = 0.0 Then
            selectEntitys.SelectAtPoint(filterPoint, rbfFilterParam)
         Else
            ' Worked example: point (10, 20) with offset 2 gives the crossing box (8, 18) to (12,
            ' 22). Anything touching or inside that square is selected.
            Dim leftBottomPoint = New MxDrawPoint()
            Dim rightTopPoint = New MxDrawPoint()
            leftBottomPoint.x = filterPoint.x - offsetValue
            leftBottomPoint.y = filterPoint.y - offsetValue
            rightTopPoint.x = filterPoint.x + offsetValue
            rightTopPoint.y = filterPoint.y + offsetValue

            selectEntitys.Select(MCAD_McSelect.mcSelectionSetCrossing, leftBottomPoint, rightTopPoint, rbfFilterParam)
         End If

         ' Both selection branches have finished with the filter by this point, so it is released
         ' before the results are copied.
         If rbfFilterParam IsNot Nothing Then Marshal.ReleaseComObject(rbfFilterParam)

         If selectEntitys.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim entitys = New MxDrawEntity(selectEntitys.Count - 1) {}
            For i As Integer = 0 To selectEntitys.Count - 1
               entitys(i) = selectEntitys.Item(i)
            Next

            Return entitys
         End If
      End Function

      ''' <summary>
      ''' Same point or square selection as GetEntityByPoint1, but with a filter the caller owns. It
      ''' is passed straight through and never released here, and may be Nothing.
      ''' </summary>
      Public Shared Function GetEntityByPoint2(filterPoint As MxDrawPoint, Optional offsetValue As Double = 0, Optional rbfFilterParam As MxDrawResbuf = Nothing) As MxDrawEntity()
         Dim selectEntitys = New MxDrawSelectionSet()

         If offsetValue = 0.0 Then
            selectEntitys.SelectAtPoint(filterPoint, rbfFilterParam)
         Else
            Dim leftBottomPoint = New MxDrawPoint()
            Dim rightTopPoint = New MxDrawPoint()
            leftBottomPoint.x = filterPoint.x - offsetValue
            leftBottomPoint.y = filterPoint.y - offsetValue
            rightTopPoint.x = filterPoint.x + offsetValue
            rightTopPoint.y = filterPoint.y + offsetValue

            selectEntitys.Select(MCAD_McSelect.mcSelectionSetCrossing, leftBottomPoint, rightTopPoint, rbfFilterParam)
         End If

         If selectEntitys.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim result = New MxDrawEntity(selectEntitys.Count - 1) {}
            For i As Integer = 0 To selectEntitys.Count - 1
               result(i) = selectEntitys.Item(i)
            Next

            Return result
         End If
      End Function

      ''' <summary>
      ''' Crossing-rectangle selection with optional layer and type criteria. It builds the filter,
      ''' delegates to the resbuf overload, then empties and releases the filter it created.
      ''' </summary>
      Public Shared Function GetEntityByRect(minPoint As MxDrawPoint, maxPoint As MxDrawPoint, Optional layerName As String = "", Optional entityType As String = Nothing) As MxDrawEntity()
         Dim rbfFilter As MxDrawResbuf = Nothing
         If Not String.IsNullOrWhiteSpace(layerName) Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName, 8)
         End If
         If Not String.IsNullOrWhiteSpace(entityType) Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If

         Dim entityObjs As MxDrawEntity() = GetEntityByRect(minPoint, maxPoint, rbfFilter)


         If rbfFilter IsNot Nothing Then
            ' RemoveAll clears the filter's entries before the COM reference is dropped.
            rbfFilter.RemoveAll()
            Marshal.ReleaseComObject(rbfFilter)
         End If
         Return entityObjs
      End Function

      ''' <summary>
      ''' Crossing selection between the two corner points with the caller's filter, which stays
      ''' owned by the caller. Entities touching the rectangle count as well as those inside it.
      ''' </summary>
      Public Shared Function GetEntityByRect(minPoint As MxDrawPoint, maxPoint As MxDrawPoint, rbfFilter As MxDrawResbuf) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(MCAD_McSelect.mcSelectionSetCrossing, minPoint, maxPoint, rbfFilter)

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim arrayEntity = New MxDrawEntity(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               arrayEntity(i) = selSet.Item(i)
            Next

            Return arrayEntity
         End If
      End Function

      ''' <summary>
      ''' Polygon selection that catches entities crossing or inside polygonPts. getHideEntity
      ''' switches to raw mode 27 in place of the crossing-polygon mode. With sortByHandle the hits
      ''' are reordered by their handle's CompareTo, otherwise they keep selection order.
      ''' </summary>
      Public Shared Function GetEntityByPolygon(polygonPts As MxDrawPoints, getHideEntity As Boolean, rbfFilter As MxDrawResbuf, Optional sortByHandle As Boolean = False) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         If getHideEntity Then
            selSet.SelectByPolygon(CType(27, MCAD_McSelect), polygonPts, rbfFilter)
         Else
            selSet.SelectByPolygon(MCAD_McSelect.mcSelectionSetCrossingPolygon, polygonPts, rbfFilter)
         End If

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            If sortByHandle Then
               Dim lstEntity = New List(Of MxDrawEntity)(selSet.Count)
               For i As Integer = 0 To selSet.Count - 1
                  lstEntity.Add(selSet.Item(i))
               Next

               ' The order comes from the handle type's own CompareTo. Without this flag the
               ' result follows the order the selection set returns.
               lstEntity.Sort(Function(x, y) x.handle.CompareTo(y.handle))

               Return lstEntity.ToArray()
            Else
               Dim resultEntity = New MxDrawEntity(selSet.Count - 1) {}
               For i As Integer = 0 To selSet.Count - 1
                  resultEntity(i) = selSet.Item(i)
               Next

               Return resultEntity
            End If
         End If
      End Function

      ''' <summary>
      ''' Shortcut for the crossing-polygon overload without the getHideEntity mode. The caller
      ''' keeps the filter.
      ''' </summary>
      Public Shared Function GetEntityByPolygon(polygonPts As MxDrawPoints, rbfFilter As MxDrawResbuf, Optional sortByHandle As Boolean = False) As MxDrawEntity()
         Return GetEntityByPolygon(polygonPts, False, rbfFilter, sortByHandle)
      End Function

      ''' <summary>
      ''' Builds layer and type criteria, runs the polygon selection unsorted, then clears and
      ''' releases the filter it created. When both strings are blank the filter stays Nothing.
      ''' </summary>
      Public Shared Function GetEntityByPolygon(boundPts As MxDrawPoints, getHideEntity As Boolean, layerName As String, entityType As String) As MxDrawEntity()
         Dim rbfFilter As MxDrawResbuf = Nothing
         If Not String.IsNullOrWhiteSpace(layerName) Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName, 8)
         End If
         If Not String.IsNullOrWhiteSpace(entityType) Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If

         Dim entityObjs As MxDrawEntity() = GetEntityByPolygon(boundPts, getHideEntity, rbfFilter, False)

         If rbfFilter IsNot Nothing Then
            rbfFilter.RemoveAll()
            Marshal.ReleaseComObject(rbfFilter)
         End If
         Return entityObjs
      End Function

      ''' <summary>
      ''' Crossing-polygon selection by layer and type without the getHideEntity mode.
      ''' </summary>
      Public Shared Function GetEntityByPolygon(boundPts As MxDrawPoints, Optional layerName As String = "", Optional entityType As String = Nothing) As MxDrawEntity()
         Return GetEntityByPolygon(boundPts, False, layerName, entityType)
      End Function

      ''' <summary>
      ''' Like GetEntityByPolygon but with window-polygon selection, so only entities inside the
      ''' polygon are kept rather than those crossing its edge. getHideEntity swaps in raw mode 26.
      ''' Sorting works the same way.
      ''' </summary>
      Public Shared Function GetEntityInPolygon(polygonPts As MxDrawPoints, getHideEntity As Boolean, rbfFilter As MxDrawResbuf, Optional sortByHandle As Boolean = False) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         If getHideEntity Then
            selSet.SelectByPolygon(CType(26, MCAD_McSelect), polygonPts, rbfFilter)
         Else
            selSet.SelectByPolygon(MCAD_McSelect.mcSelectionSetWindowPolygon, polygonPts, rbfFilter)
         End If

         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            If sortByHandle Then
               Dim lstEntity = New List(Of MxDrawEntity)(selSet.Count)
               For i As Integer = 0 To selSet.Count - 1
                  lstEntity.Add(selSet.Item(i))
               Next

               lstEntity.Sort(Function(x, y) x.handle.CompareTo(y.handle))

               Return lstEntity.ToArray()
            Else
               Dim resultEntity = New MxDrawEntity(selSet.Count - 1) {}
               For i As Integer = 0 To selSet.Count - 1
                  resultEntity(i) = selSet.Item(i)
               Next

               Return resultEntity
            End If
         End If
      End Function

      ''' <summary>
      ''' Returns the entities of a named group. GetGroup yields a resbuf of object ids, and each id
      ''' is turned back into an entity through the control. A missing group (Nothing) and an empty
      ''' group both give a zero-length array.
      ''' </summary>
      Public Shared Function GetEntitiesByGroupName(cadObj As AxMxDrawXLib.AxMxDrawX, groupName As String) As MxDrawEntity()
         Dim result As MxDrawResbuf = CType(cadObj.GetGroup(groupName), MxDrawResbuf)

         If result Is Nothing Then
            Return New MxDrawEntity(-1) {}
         Else
            If result.Count > 0 Then
               Dim groupEntitys = New MxDrawEntity(result.Count - 1) {}
               For i As Integer = 0 To result.Count - 1
                  ' Each id is resolved through this control's ObjectIdToObject, so the group must
                  ' belong to the drawing in cadObj.
                  groupEntitys(i) = CType(cadObj.ObjectIdToObject(result.AtObjectId(i)), MxDrawEntity)
               Next

               ' The group resbuf is released on both the filled and the empty path. The Nothing
               ' path has nothing to release.
               Marshal.ReleaseComObject(result)

               Return groupEntitys
            Else
               Dim emptyEntities = New MxDrawEntity(-1) {}
               Marshal.ReleaseComObject(result)

               Return emptyEntities
            End If
         End If
      End Function

      ''' <summary>
      ''' Thins a sorted ascending list of grid coordinates by dropping values that sit too close to
      ''' their predecessor. It needs at least two entries, which both callers ensure. The first
      ''' value is always kept. Each later value is compared with the value just before it in the
      ''' input list, not with the last value kept.
      ''' </summary>
      Private Shared Function DeleteUneffeciveCoordinate(lisCoordinate As List(Of Long)) As List(Of Long)
         Dim diffValue As Long() = New Long(lisCoordinate.Count - 2) {}
         For i As Integer = 1 To lisCoordinate.Count - 1
            diffValue(i - 1) = lisCoordinate(i) - lisCoordinate(i - 1)
         Next
         ' Threshold is a quarter of the mean gap. Example: [0, 2, 100, 200] has gaps 2, 98 and
         ' 100, mean 66.67, threshold 16.67. The value 2 is dropped, while 100 (gap 98) and 200
         ' (gap 100) stay, giving [0, 100, 200].
         Dim diffAvg As Double = diffValue.Sum() / (diffValue.Length) / 4
         Dim resultList = New List(Of Long)()
         resultList.Add(lisCoordinate(0))
         For i As Integer = 1 To lisCoordinate.Count - 1
            If lisCoordinate(i) - lisCoordinate(i - 1) > diffAvg Then resultList.Add(lisCoordinate(i))
         Next
         Return resultList
      End Function

      ''' <summary>
      ''' Reads the text inside one table cell. Text is grouped into visual lines: each text sets a
      ''' horizontal strip across the cell, and texts in that strip are joined left to right. The
      ''' lines are then stacked top to bottom. existKeys holds object ids already placed or
      ''' rejected, so each text is used at most once.
      ''' </summary>
      Private Shared Function GetCellValue(cadObj As AxMxDrawXLib.AxMxDrawX, minPt As MxDrawPoint, maxPt As MxDrawPoint, rbfFilter As MxDrawResbuf) As String
         Dim cellValue As String = ""
         Dim lastReadResult As MxDrawSelectionSet = CType(cadObj.NewSelectionSet(), MxDrawSelectionSet)
         Dim leftBottomPoint = New MxDrawPoint()
         Dim rightTopPoint = New MxDrawPoint()
         Dim existKeys = New List(Of Long)()
         Dim sortDict = New SortedDictionary(Of Double, String)()
         Dim columnDict = New SortedDictionary(Of Double, String)()

         ' The first crossing selection finds every candidate text in the cell. An empty cell
         ' returns "" without building any strips.
         lastReadResult.Select(MCAD_McSelect.mcSelectionSetCrossing, minPt, maxPt, rbfFilter)
         If lastReadResult.Count = 0 Then Return ""
         ' The strip rectangle always spans the full cell width. Only its y range changes per line
         ' below.
         leftBottomPoint.x = minPt.x
         rightTopPoint.x = maxPt.x
         Dim XPts As MxDrawPoints
         Dim moveOffsetX As Double
         Dim newX As Double
         Dim moveOffsetY As Double
         Dim newY As Double
         Dim txt1 As MxDrawText = Nothing
         For i As Integer = 0 To lastReadResult.Count - 1
            ' The cast assumes the filter admits only TEXT entities, which GetCellValueByCurve
            ' ensures.
            txt1 = CType(lastReadResult.Item(i), MxDrawText)
            If existKeys.Contains(txt1.ObjectID) Then Continue For

            XPts = txt1.GetBoundingBox2()
            ' The strip half-height is a quarter of the height between the text's two bounding-box
            ' points. Example: a text spanning y 10 to 14 gives a strip from 11 to 13 around its
            ' centre y of 12.
            moveOffsetY = (XPts.Item(1).y - XPts.Item(0).y) / 4
            newY = (XPts.Item(0).y + XPts.Item(1).y) / 2
            ' Only texts whose bounding-box centre lies in the cell (with the 0.5 tolerance passed
            ' here) start a line. This keeps text that merely crosses the cell border out of the
            ' cell.
            If GeometryMath.IsPointOnRectangle((XPts.Item(0).x + XPts.Item(1).x) / 2, (XPts.Item(0).y + XPts.Item(1).y) / 2, minPt, maxPt, 0.5) Then
               Dim lastRead As MxDrawSelectionSet = CType(cadObj.NewSelectionSet(), MxDrawSelectionSet)
               leftBottomPoint.y = newY - moveOffsetY
               rightTopPoint.y = newY + moveOffsetY
               ' A new selection for the strip, so texts in the same row but outside the first
               ' candidate list can still be found if they cross the strip.
               lastRead.Select(MCAD_McSelect.mcSelectionSetCrossing, leftBottomPoint, rightTopPoint, rbfFilter)

               For j As Integer = 0 To lastRead.Count - 1
                  If existKeys.Contains(lastRead.Item(j).ObjectID) Then
                     Continue For
                  End If

                  XPts = lastRead.Item(j).GetBoundingBox2()
                  moveOffsetX = (XPts.Item(0).x + XPts.Item(1).x) / 2
                  newX = moveOffsetX
                  If GeometryMath.IsPointOnRectangle(moveOffsetX, (XPts.Item(0).y + XPts.Item(1).y) / 2, minPt, maxPt, 0.5) Then

                     ' The dictionary is keyed by centre x, so equal x values collide. Each
                     ' collision bumps the key by 1. Example: two texts centred at 12.5 get keys
                     ' 12.5 and 13.5 and keep their arrival order.
                     While sortDict.ContainsKey(newX)
                        newX = newX + 1
                     End While

                     sortDict.Add(newX, CType(lastRead.Item(j), MxDrawText).TextString.Trim())
                  End If
                  ' Every text seen in the strip is marked, even one whose centre falls outside
                  ' the cell, so no later line picks it up again.
                  existKeys.Add(lastRead.Item(j).ObjectID)
               Next
               cellValue = ""
               ' SortedDictionary enumerates in ascending x, so the pieces of a line are joined
               ' left to right without separators.
               For Each [value] As KeyValuePair(Of Double, String) In sortDict
                  cellValue = cellValue & [value].Value
               Next
               sortDict.Clear()
               ' Lines are keyed by the starting text's centre y. A second line with exactly the
               ' same y would make Add throw.
               columnDict.Add(newY, cellValue)
            Else
               existKeys.Add(txt1.ObjectID)
            End If
         Next
         ' The accumulated value is seeded with one space. Lines come out in ascending y and each
         ' is prepended, so the topmost line ends up first.
         cellValue = " "
         For Each lineValue As KeyValuePair(Of Double, String) In columnDict
            ' A line is prepended directly when the regex finds a non-alphanumeric character as
            ' the last character of the accumulated text or the first character of the new line,
            ' otherwise with a slash.
            If Regex.IsMatch(Mid(cellValue, cellValue.Length, 1), "[^a-zA-Z\d]") OrElse Regex.IsMatch(Mid(lineValue.Value, 1, 1), "[^a-zA-Z\d]") Then
               cellValue = lineValue.Value & cellValue
            Else
               cellValue = lineValue.Value & "/" & cellValue
            End If
         Next

         Return cellValue.Replace("\U+00D7", "x")
      End Function

      ''' <summary>
      ''' Finds a table grid in line work and returns each cell's lower-left and upper-right
      ''' corners. Despite their names, curveXList collects the rounded y values of horizontal
      ''' segments, and curveYList collects the x values of vertical segments that reach low enough.
      ''' The result is Nothing when no usable grid is found.
      ''' </summary>
      Public Shared Function GetCellBoundByCurve(cadObj As AxMxDrawXLib.AxMxDrawX, curveEntities As MxDrawEntity()) As KeyValuePair(Of MxDrawPoint, MxDrawPoint)(,)
         Dim curveRadToXAxis As Double = 0
         Dim curveLeftBottomPoint As MxDrawPoint = Nothing
         Dim curveX As Long = 0
         Dim curveY As Long = 0
         Dim lowestDic = New Dictionary(Of Long, Long)()
         Dim curveYList = New List(Of Long)()
         Dim curveXList = New List(Of Long)()
         For entIndex As Integer = 0 To curveEntities.Length - 1
            If TypeOf curveEntities(entIndex) Is MxDrawLine Then
               Dim curveLine As MxDrawLine = CType(curveEntities(entIndex), MxDrawLine)
               ' A segment within 0.1 rad of the x axis counts as horizontal, and one within 0.1
               ' of pi/2 counts as vertical. Anything in between is ignored.
               curveRadToXAxis = GeometryMath.GetMinRadianToXAxis(curveLine.StartPoint, curveLine.EndPoint, 0.1)
               If curveRadToXAxis < 0.1 Then
                  ' CLng rounds to the nearest whole unit, so horizontal lines whose y values
                  ' round to the same integer merge into one grid row line.
                  curveY = CLng(curveLine.GetStartPoint().y)
                  If Not curveXList.Contains(curveY) Then curveXList.Add(curveY)
               ElseIf Math.Abs(curveRadToXAxis - Math.PI / 2) < 0.1 Then
                  curveX = CLng(curveLine.GetStartPoint().x)
                  If curveLine.StartPoint.y < curveLine.EndPoint.y Then
                     curveLeftBottomPoint = curveLine.StartPoint
                  Else
                     curveLeftBottomPoint = curveLine.EndPoint
                  End If

                  ' For each rounded x, only the lowest bottom end among all vertical pieces at
                  ' that x is kept. Split vertical lines are therefore judged by how far down they
                  ' reach.
                  If lowestDic.ContainsKey(curveX) Then
                     If lowestDic(curveX) > curveLeftBottomPoint.y Then lowestDic(curveX) = CLng(curveLeftBottomPoint.y)
                  Else
                     lowestDic.Add(curveX, CLng(curveLeftBottomPoint.y))
                  End If
               End If
            ElseIf TypeOf curveEntities(entIndex) Is MxDrawPolyline Then
               Dim curvePolyline As MxDrawPolyline = CType(curveEntities(entIndex), MxDrawPolyline)
               For ptIndex As Integer = 0 To curvePolyline.NumVerts - 2
                  '不考虑曲线
                  If CInt(curvePolyline.GetBulgeAt(ptIndex)) <> 0 Then Continue For
                  ' Polyline segments whose bulge rounds to 0 under CInt are handled as straight.
                  ' Larger bulges are skipped.
                  curveRadToXAxis = GeometryMath.GetMinRadianToXAxis(curvePolyline.GetPointAt(ptIndex), curvePolyline.GetPointAt(ptIndex + 1), 0.1)
                  If curveRadToXAxis < 0.1 Then
                     curveY = CLng(curvePolyline.GetPointAt(ptIndex).y)
                     If Not curveXList.Contains(curveY) Then curveXList.Add(curveY)
                  ElseIf Math.Abs(curveRadToXAxis - Math.PI / 2) < 0.1 Then
                     curveX = CLng(curvePolyline.GetPointAt(ptIndex).x)
                     If curvePolyline.GetPointAt(ptIndex).y < curvePolyline.GetPointAt(ptIndex + 1).y Then
                        curveLeftBottomPoint = curvePolyline.GetPointAt(ptIndex)
                     Else
                        curveLeftBottomPoint = curvePolyline.GetPointAt(ptIndex + 1)
                     End If

                     If lowestDic.ContainsKey(curveX) Then
                        If lowestDic(curveX) > curveLeftBottomPoint.y Then lowestDic(curveX) = CLng(curveLeftBottomPoint.y)
                     Else
                        lowestDic.Add(curveX, CLng(curveLeftBottomPoint.y))
                     End If
                  End If
               Next
            End If
         Next

         ' At least two horizontal lines are needed to bound any row.
         If curveXList.Count < 2 Then Return Nothing
         curveXList.Sort()
         curveY = curveXList(curveXList.Count - 1)
         ' A vertical counts as a column line only if its lowest point is below the top line minus
         ' a tenth of the table height. Example: horizontal y values 0, 50 and 100 give minY 90. A
         ' vertical ending at 95 is ignored, one reaching 0 is kept.
         Dim minY As Double = curveY - (curveY - curveXList(0)) / 10
         For Each lowestPair As KeyValuePair(Of Long, Long) In lowestDic
            If lowestPair.Value < minY Then curveYList.Add(lowestPair.Key)
         Next
         '控制条件Y轴交点小于2个
         If curveYList.Count < 2 Then Return Nothing
         '控制交点数目，防止程序假死
         If curveYList.Count > 1000 OrElse curveXList.Count > 1000 Then Return Nothing
         curveYList.Sort()
         ' Both lists are sorted ascending before thinning: curveXList at the earlier Sort and
         ' curveYList just above.
         curveYList = DeleteUneffeciveCoordinate(curveYList)
         curveXList = DeleteUneffeciveCoordinate(curveXList)
         '控制条件Y轴曲线数目少于1，X轴少于2.则不是表格
         If curveYList.Count < 2 OrElse curveXList.Count < 2 Then Return Nothing
         Dim XIndex As Integer = 0
         Dim lastStartPt = New MxDrawPoint()
         Dim lastEndPt = New MxDrawPoint()
         ' The first index runs over column gaps along x and the second over row gaps along y,
         ' counted from the top.
         Dim resultDic = New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(curveYList.Count - 2, curveXList.Count - 2) {}


         For y As Integer = 1 To curveYList.Count - 1
            XIndex = -1
            ' Rows are walked from the top down. Example: x values [0, 40, 80] and y values [0,
            ' 50, 100] give cell (0, 0) with corners (0, 50) and (40, 100), and cell (1, 1) with
            ' corners (40, 0) and (80, 50).
            For x As Integer = curveXList.Count - 1 To 1 Step -1
               XIndex = XIndex + 1
               lastStartPt = New MxDrawPoint()
               lastEndPt = New MxDrawPoint()
               lastEndPt.x = curveYList(y)
               lastEndPt.y = curveXList(x)
               lastStartPt.x = curveYList(y - 1)
               lastStartPt.y = curveXList(x - 1)
               resultDic(y - 1, XIndex) = New KeyValuePair(Of MxDrawPoint, MxDrawPoint)(lastStartPt, lastEndPt)
            Next
         Next

         Return resultDic
      End Function

      ''' <summary>
      ''' Applies the same grid detection as GetCellBoundByCurve to a selection set, then reads each
      ''' cell's text through GetCellValue. Every list entry is one column from left to right,
      ''' holding cell strings from top to bottom. Failed checks return the list empty rather than
      ''' Nothing.
      ''' </summary>
      Public Shared Function GetCellValueByCurve(cadObj As AxMxDrawXLib.AxMxDrawX, selCurve As MxDrawSelectionSet) As List(Of String())
         Dim curveRadToXAxis As Double = 0
         Dim curveLeftBottomPoint As MxDrawPoint = Nothing
         Dim curveX As Long = 0
         Dim curveY As Long = 0
         Dim lowestDic = New Dictionary(Of Long, Long)()
         Dim curveYList = New List(Of Long)()
         Dim curveXList = New List(Of Long)()
         Dim cellValueList As List(Of String()) = New List(Of String())()
         For entIndex As Integer = 0 To selCurve.Count - 1
            If TypeOf selCurve.Item(entIndex) Is MxDrawLine Then
               Dim curveLine As MxDrawLine = CType(selCurve.Item(entIndex), MxDrawLine)
               curveRadToXAxis = GeometryMath.GetMinRadianToXAxis(curveLine.StartPoint, curveLine.EndPoint, 0.1)
               If curveRadToXAxis < 0.1 Then
                  curveY = CLng(curveLine.GetStartPoint().y)
                  If Not curveXList.Contains(curveY) Then curveXList.Add(curveY)
               ElseIf Math.Abs(curveRadToXAxis - Math.PI / 2) < 0.1 Then
                  curveX = CLng(curveLine.GetStartPoint().x)
                  If curveLine.StartPoint.y < curveLine.EndPoint.y Then
                     curveLeftBottomPoint = curveLine.StartPoint
                  Else
                     curveLeftBottomPoint = curveLine.EndPoint
                  End If

                  If lowestDic.ContainsKey(curveX) Then
                     If lowestDic(curveX) > curveLeftBottomPoint.y Then lowestDic(curveX) = CLng(curveLeftBottomPoint.y)
                  Else
                     lowestDic.Add(curveX, CLng(curveLeftBottomPoint.y))
                  End If
               End If
            Else
               ' Every item that is not a line is cast to a polyline, so the selection must hold
               ' only lines and polylines. Any other type makes this cast throw.
               Dim curvePolyline As MxDrawPolyline = CType(selCurve.Item(entIndex), MxDrawPolyline)
               For ptIndex As Integer = 0 To curvePolyline.NumVerts - 2
                  '不考虑曲线
                  If CInt(curvePolyline.GetBulgeAt(ptIndex)) <> 0 Then Continue For
                  curveRadToXAxis = GeometryMath.GetMinRadianToXAxis(curvePolyline.GetPointAt(ptIndex), curvePolyline.GetPointAt(ptIndex + 1), 0.1)
                  If curveRadToXAxis < 0.1 Then
                     curveY = CLng(curvePolyline.GetPointAt(ptIndex).y)
                     If Not curveXList.Contains(curveY) Then curveXList.Add(curveY)
                  ElseIf Math.Abs(curveRadToXAxis - Math.PI / 2) < 0.1 Then
                     curveX = CLng(curvePolyline.GetPointAt(ptIndex).x)
                     If curvePolyline.GetPointAt(ptIndex).y < curvePolyline.GetPointAt(ptIndex + 1).y Then
                        curveLeftBottomPoint = curvePolyline.GetPointAt(ptIndex)
                     Else
                        curveLeftBottomPoint = curvePolyline.GetPointAt(ptIndex + 1)
                     End If

                     If lowestDic.ContainsKey(curveX) Then
                        If lowestDic(curveX) > curveLeftBottomPoint.y Then lowestDic(curveX) = CLng(curveLeftBottomPoint.y)
                     Else
                        lowestDic.Add(curveX, CLng(curveLeftBottomPoint.y))
                     End If
                  End If
               Next
            End If
         Next

         If curveXList.Count < 2 Then Return cellValueList
         curveXList.Sort()
         curveY = curveXList(curveXList.Count - 1)
         Dim minY As Double = curveY - (curveY - curveXList(0)) / 10
         For Each lowestPair As KeyValuePair(Of Long, Long) In lowestDic
            If lowestPair.Value < minY Then curveYList.Add(lowestPair.Key)
         Next
         '控制条件Y轴交点小于2个
         If curveYList.Count < 2 Then Return cellValueList
         '控制交点数目，防止程序假死
         If curveYList.Count > 1000 OrElse curveXList.Count > 1000 Then Return cellValueList
         curveYList.Sort()
         curveYList = DeleteUneffeciveCoordinate(curveYList)
         curveXList = DeleteUneffeciveCoordinate(curveXList)
         '控制条件Y轴曲线数目少于1，X轴少于2.则不是表格
         If curveYList.Count < 2 OrElse curveXList.Count < 2 Then Return cellValueList
         Dim XIndex As Integer = 0
         Dim tempResbuf As MxDrawResbuf = New MxDrawResbuf()
         Dim lastReadText As MxDrawText = Nothing
         ' The two corner points are reused for every cell. GetCellValue reads them before the
         ' next iteration overwrites them.
         Dim lastStartPt As MxDrawPoint = New MxDrawPoint()
         Dim lastEndPt As MxDrawPoint = New MxDrawPoint()
         ' Restricting the cell search to TEXT is what lets GetCellValue cast each hit to
         ' MxDrawText.
         tempResbuf.AddStringEx("TEXT", 5020)

         For y As Integer = 1 To curveYList.Count - 1
            XIndex = -1
            ' One string slot per row gap between consecutive horizontal lines, filled from the
            ' top row down.
            Dim rowCellValue As String() = New String(curveXList.Count - 2) {}
            For x As Integer = curveXList.Count - 1 To 1 Step -1
               XIndex = XIndex + 1
               lastEndPt.x = curveYList(y)
               lastEndPt.y = curveXList(x)
               lastStartPt.x = curveYList(y - 1)
               lastStartPt.y = curveXList(x - 1)
               rowCellValue(XIndex) = GetCellValue(cadObj, lastStartPt, lastEndPt, tempResbuf)
            Next
            cellValueList.Add(rowCellValue)
         Next
         ' One shared filter serves all cells and is released once after the whole grid is read.
         Marshal.ReleaseComObject(tempResbuf)
         Return cellValueList
      End Function

      ''' <summary>
      ''' Returns every ACAD_PROXY_ENTITY in this control's drawing. It returns Nothing, not an
      ''' empty array, when there are none.
      ''' </summary>
      Public Shared Function GetTzEntity(cadObj As AxMxDrawXLib.AxMxDrawX) As MxDrawEntity()
         ' Made current first, because the selection set below is created without any reference to
         ' a control.
         cadObj.MakeCurrentOcx()
         Dim filter As MxDrawResbuf = New MxDrawResbuf()
         Dim selSet As New MxDrawSelectionSet()
         filter.AddStringEx("ACAD_PROXY_ENTITY", 5020)
         selSet.AllSelect(filter)
         Marshal.ReleaseComObject(filter)
         If selSet.Count = 0 Then
            Return Nothing
         Else
            Dim resultEntity = New MxDrawEntity(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               resultEntity(i) = selSet.Item(i)
            Next

            Return resultEntity
         End If
      End Function

      ''' <summary>
      ''' Returns every member of the group that holds the given entity. If the entity belongs to no
      ''' group, it returns a one-element array with just that entity.
      ''' </summary>
      Public Shared Function GetGroupEntityByEntity(mxCadObj As AxMxDrawXLib.AxMxDrawX, entity As MxDrawEntity) As MxDrawEntity()
         Dim groupName As String = GraphicParameter.GetGroupNameByEntity(mxCadObj, entity)

         If String.IsNullOrEmpty(groupName) Then Return New MxDrawEntity() {entity}
         Return GetEntitiesByGroupName(mxCadObj, groupName)
      End Function

      Public Shared Function GetGroupEntityByEntity(mxCadObj As AxMxDrawXLib.AxMxDrawX, blockEntity As MxDrawBlockReference) As MxDrawEntity()
         ' These overloads only upcast to MxDrawEntity so block references and custom entities
         ' share the same group lookup.
         Return GetGroupEntityByEntity(mxCadObj, CType(blockEntity, MxDrawEntity))
      End Function

      Public Shared Function GetGroupEntityByEntity(mxCadObj As AxMxDrawXLib.AxMxDrawX, customEntity As MxDrawCustomEntity) As MxDrawEntity()
         Return GetGroupEntityByEntity(mxCadObj, CType(customEntity, MxDrawEntity))
      End Function

      ''' <summary>
      ''' Runs a selection in raw mode 9 with an optional filter owned by the caller. Returns a
      ''' zero-length array when nothing is selected.
      ''' </summary>
      Public Shared Function GetSelectEntity(Optional rbfFilter As MxDrawResbuf = Nothing) As MxDrawEntity()
         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(CType(9, MCAD_McSelect), Nothing, Nothing, rbfFilter)
         If selSet.Count = 0 Then
            Return New MxDrawEntity(-1) {}
         Else
            Dim allEntities = New MxDrawEntity(selSet.Count - 1) {}
            For i As Integer = 0 To selSet.Count - 1
               allEntities(i) = selSet.Item(i)
            Next
            Return allEntities
         End If
      End Function

      ''' <summary>
      ''' Builds a type and layer filter (empty strings add nothing) and runs the mode-9 selection.
      ''' The resbuf is always created and always released after use.
      ''' </summary>
      Public Shared Function GetSelectEntity(entityType As String, Optional layerName As String = "") As MxDrawEntity()
         Dim rbfFilter = New MxDrawResbuf()
         If Not String.IsNullOrEmpty(layerName) Then rbfFilter.AddStringEx(layerName, 8)
         If Not String.IsNullOrEmpty(entityType) Then rbfFilter.AddStringEx(entityType, 5020)
         Dim selSetEntity As MxDrawEntity() = GraphicFilter.GetSelectEntity(rbfFilter)
         Marshal.ReleaseComObject(rbfFilter)
         Return selSetEntity
      End Function

      ''' <summary>
      ''' Writes the selected entities to a DWG file. Their object ids go into a resbuf, Wblock
      ''' copies them into a new database with insertPoint as the base point, and SaveAs writes it
      ''' with format value 10. Returns the SaveAs result, or False on any exception.
      ''' </summary>
      Public Shared Function SavePartToDwg(cadObj As AxMxDrawXLib.AxMxDrawX, selEntity As MxDrawSelectionSet, insertPoint As MxDrawPoint, dwgFilePath As String) As Boolean
         Dim tempResbuf As MxDrawResbuf = New MxDrawResbuf()
         Try
            Dim i As Integer
            For i = 0 To selEntity.Count - 1
               tempResbuf.AddObjectId(selEntity.Item(i).ObjectID)
            Next
            Dim objMxDraDatabase = CType(cadObj.GetDatabase(), MxDrawDatabase).Wblock(tempResbuf, insertPoint)
            Dim bSaveAs As Boolean = objMxDraDatabase.SaveAs(dwgFilePath, 10)
            Marshal.ReleaseComObject(objMxDraDatabase)
            Marshal.ReleaseComObject(tempResbuf)
            Return bSaveAs
         Catch ex As Exception
            Marshal.ReleaseComObject(tempResbuf)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Writes shifted copies of the selection. Each entity is copied, the copy is moved by
      ''' moveVect, the copies are written with Wblock, and the copies are then erased so the
      ''' drawing ends as it began. If an exception occurs after some copies exist, they stay in the
      ''' drawing, because erasing happens only on the success path.
      ''' </summary>
      Public Shared Function SavePartToDwg(cadObj As AxMxDrawXLib.AxMxDrawX, selEntity As MxDrawSelectionSet, moveVect As MxDrawVector3d, dwgFilePath As String) As Boolean
         Dim nullPt As MxDrawPoint = New MxDrawPoint()
         Dim ModiVect As MxDrawPoint = New MxDrawPoint()
         ' nullPt and ModiVect start as equal fresh points and only ModiVect has the vector added,
         ' so moving from one to the other shifts each copy by exactly moveVect.
         ModiVect.Add(moveVect)
         Dim tempResbuf As MxDrawResbuf = New MxDrawResbuf()
         Try
            Dim i As Integer
            For i = 0 To selEntity.Count - 1
               Dim TempEnt As MxDrawEntity = CType(selEntity.Item(i).Copy(), MxDrawEntity)
               TempEnt.Move(nullPt, ModiVect)
               tempResbuf.AddObjectId(TempEnt.ObjectID)
            Next

            Dim objMxDraDatabase = CType(cadObj.GetDatabase, MxDrawDatabase).Wblock(tempResbuf, New MxDrawPoint)
            ' Wblock gives the new database its own linetype scale. Copying the source value keeps
            ' dashed lines looking the same in the saved file.
            objMxDraDatabase.LinetypeScale = CType(cadObj.GetDatabase, MxDrawDatabase).LinetypeScale
            Dim bSaveAs As Boolean = objMxDraDatabase.SaveAs(dwgFilePath, 13)
            ' The ids in tempResbuf are the temporary copies, not the originals, so only those are
            ' erased.
            For index As Integer = 0 To tempResbuf.Count - 1
               cadObj.Erase(tempResbuf.AtObjectId(index))
            Next

            Marshal.ReleaseComObject(objMxDraDatabase)
            Marshal.ReleaseComObject(tempResbuf)
            Return bSaveAs
         Catch ex As Exception
            Marshal.ReleaseComObject(tempResbuf)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Writes the listed entities to a DWG file with a fresh point as the Wblock base. Before
      ''' saving, every layer in the exported database is turned on, so entities on layers that were
      ''' off still show when the file is opened.
      ''' </summary>
      Public Shared Function SavePartToDwg(cadObj As AxMxDrawXLib.AxMxDrawX, listObj As List(Of MxDrawEntity), dwgFilePath As String, Optional BasePoint As MxDrawPoint = Nothing) As Boolean
         Dim tempResbuf As MxDrawResbuf = New MxDrawResbuf()
         Try
            Dim i As Integer
            For i = 0 To listObj.Count - 1
               Dim ent As MxDrawEntity
               ent = listObj.Item(i)
               tempResbuf.AddObjectId(ent.ObjectID)
            Next

            Dim objMxDraDatabase = CType(cadObj.GetDatabase, MxDrawDatabase).Wblock(tempResbuf, New MxDrawPoint)
            objMxDraDatabase.LinetypeScale = CType(cadObj.GetDatabase, MxDrawDatabase).LinetypeScale
            Dim objMxDrawLayerTableIterator = CType(objMxDraDatabase, MxDrawDatabase).GetLayerTable().NewIterator
            ' Start(True, True) is called before the walk. The loop then steps through every layer
            ' record of the exported database, not the source drawing.
            objMxDrawLayerTableIterator.Start(True, True)
            While Not objMxDrawLayerTableIterator.Done()
               Dim objMxDrawLayerTableRecord = objMxDrawLayerTableIterator.GetRecord
               objMxDrawLayerTableRecord.IsOff = False
               objMxDrawLayerTableIterator.Step()
            End While
            Dim bSaveAs As Boolean = objMxDraDatabase.SaveAs(dwgFilePath, 13)

            Marshal.ReleaseComObject(objMxDraDatabase)
            Marshal.ReleaseComObject(tempResbuf)
            Return bSaveAs
         Catch ex As Exception
            Marshal.ReleaseComObject(tempResbuf)
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Merges a DWG file into the target control under a name prefix. It reads the file into a
      ''' separate database, prefixes layer and block names, rehomes block content that was on layer
      ''' 0, and then hands the prepared database to the control's Mx_Marge command. An unreadable
      ''' file returns silently without changing anything.
      ''' </summary>
      Public Shared Sub ImportDwgToMxCadObj(targetCadObj As AxMxDrawXLib.AxMxDrawX, dwgPath As String, prefixName As String)
         Dim needImportDb = New MxDrawDatabase()
         Dim isRead As Boolean = needImportDb.ReadDwgFile(dwgPath, "")

         If Not isRead Then Return

         Dim layerIter = needImportDb.GetLayerTable().NewIterator()
         While Not layerIter.Done()
            Dim layerRecord = layerIter.GetRecord()

            ' Renaming happens before SetBlockLayer runs, because that method looks for the
            ' renamed form of layer 0 (prefix followed by _0).
            layerRecord.Name = prefixName & "_" & layerRecord.Name
            layerRecord.IsLocked = False


            ' Layers that were off are switched on but frozen, so their content stays hidden after
            ' the merge.
            If layerRecord.IsOff Then
               layerRecord.IsOff = False
               layerRecord.IsFrozen = True
            End If

            layerIter.Step()
         End While

         Dim tableIter = needImportDb.GetBlockTable().NewIterator()
         While Not tableIter.Done()
            Dim blkRecord = tableIter.GetRecord()
            ' Block names containing an asterisk are left unchanged. Every other block gets the
            ' prefix so it cannot clash with blocks already in the target drawing.
            If Not blkRecord.Name.Contains("*") Then blkRecord.Name = prefixName & "_" & blkRecord.Name
            tableIter.Step()
         End While

         ' Only block references directly in the current space start the walk. Nested references
         ' are reached through SetBlockLayer's recursion.
         Dim blkIter = needImportDb.CurrentSpace().NewIterator()
         While Not blkIter.Done()
            Dim ent = blkIter.GetEntity()
            If TypeOf ent Is MxDrawBlockReference Then SetBlockLayer(targetCadObj, CType(ent, MxDrawBlockReference), prefixName)
            blkIter.Step()
         End While

         Dim resultEntIds = New MxDrawResbuf()
         resultEntIds.AddObjectId(needImportDb.InteriorPoint)
         resultEntIds.AddObjectId(132440)
         ' The imported database is passed to Mx_Marge by placing its InteriorPoint and a fixed id
         ' value in a resbuf. The display is refreshed afterwards so the merged entities appear.
         targetCadObj.CallEx("Mx_Marge", resultEntIds)
         targetCadObj.UpdateDisplay()
      End Sub

      ''' <summary>
      ''' Moves entities inside a block definition off the prefixed layer 0 onto the layer of the
      ''' given reference, recursing into nested references. Because the definition is shared, the
      ''' first reference visited decides the layer. Later references no longer find the prefixed
      ''' layer-0 entries.
      ''' </summary>
      Private Shared Sub SetBlockLayer(targetCadObj As AxMxDrawXLib.AxMxDrawX, blo As MxDrawBlockReference, prefixName As String)
         Dim iter = CType(blo.BlockTableRecord, MxDrawBlockTableRecord).NewIterator()

         iter.Start()

         While Not iter.Done()
            Dim ent = iter.GetEntity()

            ' The match is exact and case-sensitive against prefix followed by _0, which is the
            ' name ImportDwgToMxCadObj gave the imported layer 0.
            If ent.Layer = prefixName & "_0" Then ent.Layer = blo.Layer

            If TypeOf ent Is MxDrawBlockReference Then SetBlockLayer(targetCadObj, CType(ent, MxDrawBlockReference), prefixName)

            iter.Step()
         End While

         ' Attributes of the reference itself are moved to layer 0 of the drawing. Items the
         ' control returns as Nothing are skipped.
         For i As Integer = 0 To blo.AttributeCount
            Dim attr = blo.AttributeItem(i)
            If attr Is Nothing Then Continue For
            attr.Layer = "0"
         Next
      End Sub

      ''' <summary>
      ''' Selects every entity carrying extended data under the given application name with a
      ''' matching long value (code 1071), optionally limited by layer and type. A missing
      ''' application name returns an empty list before any selection runs.
      ''' </summary>
      Public Shared Function GetEntityOfXData(xDataType As String, xDataValue As Integer, Optional layerName As String = "", Optional entityType As String = "") As List(Of MxDrawEntity)
         Dim result = New List(Of MxDrawEntity)()
         Dim selSet = New MxDrawSelectionSet()
         Dim rbfFilter = New MxDrawResbuf()

         If xDataType Is Nothing OrElse xDataType = "" Then Return result

         rbfFilter.AddAppName(xDataType)
         ' Zero is a real value here: this overload always adds the value criterion, unlike the
         ' windowed Integer overload, which skips it for 0.
         rbfFilter.AddLongEx(xDataValue, 1071)
         If layerName IsNot Nothing AndAlso layerName <> "" Then rbfFilter.AddStringEx(layerName, 8)
         If entityType IsNot Nothing AndAlso entityType <> "" Then rbfFilter.AddStringEx(entityType, 5020)

         selSet.Select(MCAD_McSelect.mcSelectionSetAll, Nothing, Nothing, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         If selSet.Count <> 0 Then
            For i As Integer = 0 To selSet.Count - 1
               result.Add(selSet.Item(i))
            Next
         End If

         Return result
      End Function

      ''' <summary>
      ''' Selects by extended-data application name and, when given, a string value under code 1000.
      ''' Without an application name the result is an empty list.
      ''' </summary>
      Public Shared Function GetEntityOfXData(xDataType As String, xDataValue As String, Optional layerName As String = "", Optional entityType As String = "") As List(Of MxDrawEntity)
         Dim result = New List(Of MxDrawEntity)()
         Dim selSet = New MxDrawSelectionSet()
         Dim rbfFilter As MxDrawResbuf = New MxDrawResbuf()

         If xDataType Is Nothing OrElse xDataType = "" Then Return result

         rbfFilter.AddAppName(xDataType)

         If xDataValue IsNot Nothing AndAlso xDataValue <> "" Then rbfFilter.AddStringEx(xDataValue, 1000)

         selSet.Select(MCAD_McSelect.mcSelectionSetAll, Nothing, Nothing, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         If selSet.Count <> 0 Then
            For i As Integer = 0 To selSet.Count - 1
               result.Add(selSet.Item(i))
            Next
         End If

         Return result
      End Function

      ''' <summary>
      ''' Windowed extended-data selection. MxFilterStyle is cast straight to the selection mode, so
      ''' its numeric values must line up with MCAD_McSelect. All criteria are optional, and the
      ''' filter may stay empty.
      ''' </summary>
      Public Shared Function GetEntityOfXData(minPoint As MxDrawPoint, maxPoint As MxDrawPoint, xDataType As String, xDataValue As String, Optional layerName As String = Nothing, Optional entityType As String = Nothing, Optional mxFilterStyle As MxFilterStyle = MxFilterStyle.Window_Crossing_Show) As List(Of MxDrawEntity)
         Dim selSet = New MxDrawSelectionSet()
         Dim rbfFilter As MxDrawResbuf = New MxDrawResbuf()

         If xDataType IsNot Nothing AndAlso xDataType <> "" Then rbfFilter.AddAppName(xDataType)
         ' The string value is converted with CInt, so it must hold a whole number. Text that does
         ' not convert makes CInt throw before any selection runs.
         If xDataValue IsNot Nothing AndAlso xDataValue <> "" Then rbfFilter.AddLongEx(CInt(xDataValue), 1000)

         If layerName IsNot Nothing AndAlso layerName <> "" Then rbfFilter.AddStringEx(layerName, 8)
         If entityType IsNot Nothing AndAlso entityType <> "" Then rbfFilter.AddStringEx(entityType, 5020)
         selSet.Select(CType(mxFilterStyle, MCAD_McSelect), minPoint, maxPoint, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         Dim result = New List(Of MxDrawEntity)()
         If selSet.Count <> 0 Then
            For i As Integer = 0 To selSet.Count - 1
               result.Add(selSet.Item(i))
            Next
         End If

         Return result
      End Function

      ''' <summary>
      ''' Integer form of the windowed extended-data query. A value of 0 means no value criterion,
      ''' so only the application name, layer and type restrict the result.
      ''' </summary>
      Public Shared Function GetEntityOfXData(minPoint As MxDrawPoint, maxPoint As MxDrawPoint, xDataType As String, xDataValue As Integer, Optional layerName As String = Nothing, Optional entityType As String = Nothing, Optional mxFilterStyle As MxFilterStyle = MxFilterStyle.Window_Crossing_Show) As List(Of MxDrawEntity)
         Dim selSet = New MxDrawSelectionSet()
         Dim rbfFilter As MxDrawResbuf = New MxDrawResbuf()

         If xDataType IsNot Nothing AndAlso xDataType <> "" Then rbfFilter.AddAppName(xDataType)
         If xDataValue <> 0 Then rbfFilter.AddLongEx(xDataValue, 1071)

         If layerName IsNot Nothing AndAlso layerName <> "" Then rbfFilter.AddStringEx(layerName, 8)
         If entityType IsNot Nothing AndAlso entityType <> "" Then rbfFilter.AddStringEx(entityType, 5020)
         selSet.Select(CType(mxFilterStyle, MCAD_McSelect), minPoint, maxPoint, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         Dim result = New List(Of MxDrawEntity)()
         If selSet.Count <> 0 Then
            For i As Integer = 0 To selSet.Count - 1
               result.Add(selSet.Item(i))
            Next
         End If

         Return result
      End Function

      ''' <summary>
      ''' Polygon selection that returns a list. Fewer than three points, or no points, return an
      ''' empty list. isCross picks crossing versus inside-only behaviour, and isHide picks the raw
      ''' modes 27 and 26 in place of the named polygon modes.
      ''' </summary>
      Public Shared Function GetEntityOfPs(ps As MxDrawPoints, Optional layerName As String = "", Optional entityType As String = Nothing, Optional isCross As Boolean = True, Optional isHide As Boolean = False) As List(Of MxDrawEntity)
         Dim result = New List(Of MxDrawEntity)()
         If ps Is Nothing Then Return result
         If ps.Count < 3 Then Return result
         Dim rbfFilter As MxDrawResbuf = Nothing

         If layerName <> "" Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName, 8)
         End If
         ' Comparing a String with Nothing in Visual Basic treats Nothing as an empty string, so
         ' this test just means a non-empty type name.
         If entityType <> Nothing Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If
         Dim selectMode As MCAD_McSelect = MCAD_McSelect.mcSelectionSetWindow
         ' The four branches cover every combination of the two flags, so the initial window mode
         ' is always replaced.
         If isCross AndAlso isHide Then
            selectMode = CType(27, MCAD_McSelect)
         ElseIf isCross AndAlso (Not isHide) Then
            selectMode = MCAD_McSelect.mcSelectionSetCrossingPolygon
         ElseIf (Not isCross) AndAlso (Not isHide) Then
            selectMode = MCAD_McSelect.mcSelectionSetWindowPolygon
         ElseIf (Not isCross) AndAlso isHide Then
            selectMode = CType(26, MCAD_McSelect)
         End If
         Dim selSet = New MxDrawSelectionSet()
         selSet.SelectByPolygon(selectMode, ps, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         If selSet.Count = 0 Then
            Return result
         Else
            For print As Integer = 0 To selSet.Count - 1
               result.Add(selSet.Item(print))
            Next
         End If

         Return result
      End Function

      ''' <summary>
      ''' Turns a polyline into a point list for GetEntityOfPs. When the first segment has a bulge,
      ''' sampled points along the curve are used, otherwise the vertices. Only that first segment's
      ''' bulge is checked.
      ''' </summary>
      Public Shared Function GetEntityOfPl(pl As MxDrawPolyline, Optional layerName As String = "", Optional entityType As String = Nothing, Optional isCross As Boolean = True, Optional isHide As Boolean = False) As List(Of MxDrawEntity)
         Dim result = New List(Of MxDrawEntity)()
         If pl Is Nothing Then Return result

         Dim ps = New MxDrawPoints()

         If pl.GetBulgeAt(0) <> 0 Then
            ps = CType(pl.GetSamplePoints(5), MxDrawPoints)
         Else
            For i As Integer = 0 To pl.NumVerts - 1
               ps.Add2(pl.GetPointAt(i))
            Next
         End If

         Return GetEntityOfPs(ps, layerName, entityType, isCross, isHide)
      End Function

      ''' <summary>
      ''' Rectangle counterpart of GetEntityOfPs. isCross chooses crossing over window selection,
      ''' and isHide swaps in the raw modes 21 and 20. Layer and type criteria are optional.
      ''' </summary>
      Public Shared Function GetEntityOfRect(minPoint As MxDrawPoint, maxPoint As MxDrawPoint, Optional layerName As String = "", Optional entityType As String = Nothing, Optional isCross As Boolean = True, Optional isHide As Boolean = False) As List(Of MxDrawEntity)
         Dim rbfFilter As MxDrawResbuf = Nothing
         If layerName <> "" Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName, 8)
         End If
         If entityType <> Nothing Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If
         Dim selectMode As MCAD_McSelect = MCAD_McSelect.mcSelectionSetWindow
         If isCross AndAlso isHide Then
            selectMode = CType(21, MCAD_McSelect)
         ElseIf isCross AndAlso (Not isHide) Then
            selectMode = MCAD_McSelect.mcSelectionSetCrossing
         ElseIf (Not isCross) AndAlso (Not isHide) Then
            selectMode = MCAD_McSelect.mcSelectionSetWindow
         ElseIf (Not isCross) AndAlso isHide Then
            selectMode = CType(20, MCAD_McSelect)
         End If
         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(selectMode, minPoint, maxPoint, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         Dim result = New List(Of MxDrawEntity)()
         ' No empty-check is needed here: a zero count skips the loop and returns an empty list.
         For print As Integer = 0 To selSet.Count - 1
            result.Add(selSet.Item(print))
         Next

         Return result
      End Function

      ''' <summary>
      ''' Whole-drawing selection by optional trimmed layer, type and name (code 2). Proxy entities
      ''' are skipped. The result is in reverse selection order because the loop runs from the last
      ''' item down.
      ''' </summary>
      Public Shared Function GetAllEntity1(Optional layerName As String = "", Optional entityType As String = Nothing, Optional name As String = Nothing) As List(Of MxDrawEntity)
         Dim result = New List(Of MxDrawEntity)()
         Dim rbfFilter As MxDrawResbuf = Nothing

         If layerName IsNot Nothing AndAlso layerName.Trim() <> "" Then
            rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(layerName.Trim(), 8)
         End If
         If entityType <> Nothing AndAlso entityType <> "" Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(entityType, 5020)
         End If
         If name <> Nothing AndAlso name <> "" Then
            If rbfFilter Is Nothing Then rbfFilter = New MxDrawResbuf()
            rbfFilter.AddStringEx(name, 2)
         End If
         Dim selSet = New MxDrawSelectionSet()
         selSet.Select(MCAD_McSelect.mcSelectionSetAll, Nothing, Nothing, rbfFilter)
         If rbfFilter IsNot Nothing Then Marshal.ReleaseComObject(rbfFilter)
         If selSet.Count <> 0 Then
            For print As Integer = selSet.Count - 1 To 0 Step -1
               Dim ent As MxDrawEntity = selSet.Item(print)
               If ent.Dxf0 = "ACAD_PROXY_ENTITY" Then Continue For
               result.Add(ent)
            Next
         End If

         Return result
      End Function

      Public Shared Function GetEntityOfPoint(filterPoint As MxDrawPoint, Optional offsetValue As Double = 0, Optional layerName As String = Nothing, Optional entityType As String = Nothing, Optional isHide As Boolean = False) As List(Of MxDrawEntity)
         ' An offset of 0 becomes 1, so this always selects with a crossing square. Example: point
         ' (5, 5) with offset 0 searches (4, 4) to (6, 6).
         If offsetValue = 0.0 Then offsetValue = 1
         Dim leftBottomPoint As MxDrawPoint = New MxDrawPoint()
         Dim rightTopPoint As MxDrawPoint = New MxDrawPoint()
         leftBottomPoint.x = filterPoint.x - offsetValue
         leftBottomPoint.y = filterPoint.y - offsetValue
         rightTopPoint.x = filterPoint.x + offsetValue
         rightTopPoint.y = filterPoint.y + offsetValue
         Return GetEntityOfRect(leftBottomPoint, rightTopPoint, layerName, entityType, True, isHide)
      End Function
   End Class
End Namespace
