' Runs an interactive window-picking command. The user clicks pairs of corners, each pair selects
' the drawing entities inside that rectangle, and the loop repeats until the user confirms or
' cancels. While one corner is held in listPt, DynWorldDrawing previews a rectangle to the cursor.
' After the second corner, AddHandle draws a numbered rectangle on a dedicated layer and records
' its handles. On confirm, each window's entities are filtered and sorted by MoveObj, optionally
' given a boundary rectangle, shifted so their smallest bound sits at (100,100), and handed with
' the handles and next number to PickBoxChange. On cancel, or when nothing survives filtering, the
' temporary rectangles and labels are erased, and the calling form is shown again either way.
Imports BelneVia
Imports BelneVia.Geometry
Imports BelneVia.Command
Imports MxDrawXLib
Imports CxFmToolDM.ToolUI
Imports BelneVia.MxDbOperation
Imports RebarChange
Imports RaldaZa

Imports RenraRio

Public Class MyPickSelect
    Inherits ExcuteSingleSubCmdBase
    Sub New(parentExcute As IExcuteCommand)
        MyBase.New(parentExcute, False)
    End Sub

    ''' <summary>
    ''' Corners picked for the current window. It holds zero or one point between windows and is
    ''' cleared once a second corner completes a window, or when a cancel drops a lone first corner.
    ''' DynWorldDrawing reads it and previews only while exactly one corner is held.
    ''' </summary>
    Private listPt As New List(Of MxDrawPoint)

    ''' <summary>
    ''' The preview rectangle spans the held corner and the cursor position (e.dX, e.dY) and is
    ''' drawn with the same line weight and layer as the permanent rectangles.
    ''' </summary>
    Protected Overrides Sub DynWorldDrawing(e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
        If listPt.Count = 1 Then

            ' Turns off mxcCmdDynShow whenever it is on, on every preview redraw.
            If MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcCmdDynShow) Then
                MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcCmdDynShow, False)
            End If
            Dim localCad As MxDrawXLib.MxDrawWorldDraw = e.pWorldDraw

            Dim localCurrentMoveCoor As MxDrawPoint = New MxDrawPointClass
            localCurrentMoveCoor.x = e.dX
            localCurrentMoveCoor.y = e.dY

            Dim localMinCoor As MxDrawPoint = New MxDrawPointClass
            Dim localMaxCoor As MxDrawPoint = New MxDrawPointClass

            BelneVia.MxDbOperation.GetCoorPt(listPt(0), localCurrentMoveCoor, localMinCoor, localMaxCoor)

            Dim pt1 As MxDrawPoint = New MxDrawPointClass

            Dim pt2 As MxDrawPoint = New MxDrawPointClass

            ' The other two corners come from crossing the min/max coordinates: min (0,0) and max
            ' (300,200) give pt2 (0,200) and pt1 (300,0).
            pt2.x = localMinCoor.x
            pt2.y = localMaxCoor.y

            pt1.x = localMaxCoor.x
            pt1.y = localMinCoor.y

            Dim localPts As MxDrawPoints = TwoLineToPs(localMinCoor, pt1, pt2, localMaxCoor)

            Dim localPolyline As MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(localPts, True)
            localPolyline.Lineweight = MCAD_LWEIGHT.mcLnWt030
            localCad.Color = &HFFFF00
            localCad.Layer = layerStr
            localCad.DrawEntity(localPolyline)

        End If

    End Sub
    ''' <summary>
    ''' Empty until CommandRunning sets it. Temporary rectangles and labels are placed on this
    ''' layer, and the window filter skips anything already on it.
    ''' </summary>
    Private layerStr As String = ""
    Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
        StartDynDraw()
        ' inObjs(0) serves both as the PickBoxChange1 that receives the result and as the Form
        ' that is hidden and shown again.
        Dim param As PickBoxChange1 = inObjs(0)

        Dim localColor As MxDrawMcCmColor = New MxDrawMcCmColorClass
        localColor.SetRGB(255, 255, 0)
        ' The layer name combines ExcelDataLayerName with the current drawing id, so each drawing
        ' gets its own layer. It is created with RGB(255,255,0) only if it is absent.
        layerStr = ExcelDataLayerName & ProjUiManage.ActivityDwgNode.GetCurrentDrawingId & "套筋"
        If Not MxBase.Layer.LayerOperate.IsHaveLayer(projDBManage.DrawingCadObj, layerStr) Then

            MxBase.Layer.LayerOperate.CreateLayer(projDBManage.DrawingCadObj, layerStr, localColor, False)
        End If

        Dim isPreByValue As Boolean = False
        Dim selNoChange As Integer = 1

        ' There are two argument layouts. With 3 items they are (form, isPreByValue, starting
        ' number), and the form is hidden here. Otherwise they are (form, owner form,
        ' isPreByValue, starting number); the form is not hidden, and it is later shown with
        ' inObjs(1) as its owner.
        If inObjs.Count = 3 Then
            Dim form As Form = inObjs(0)
            form.Visible = False
            isPreByValue = inObjs(1)

            selNoChange = inObjs(2)
        Else
            isPreByValue = inObjs(2)

            selNoChange = inObjs(3)
        End If

        ' One inner list per completed window, in pick order, so each window later becomes its own
        ' entry in listData.
        Dim listSelectResult As New List(Of List(Of MxDrawEntity))

        ' Handles of every rectangle and label drawn by AddHandle. They are erased on cancel or on
        ' an empty result, and otherwise passed to PickBoxChange.
        Dim listPolylineHandle As New List(Of String)
        ProjUiManage.GuidanceTool.SetInfo("选择修改图形，共1步13句话")

        projDBManage.DrawingCadObj.ClearCurrentSelect()
        ' Text is forced visible and points hidden while picking.
        If Not MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcShowText) Then
            MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcShowText, True)
        End If
        If MxBase.MxCadSystemVar.GetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcShowPoint) Then
            MxBase.MxCadSystemVar.SetBlnSysVar(projDBManage.DrawingCadObj, MxBase.MxCadSystemVar.MxblnSysVarName.mxcShowPoint, False)
        End If

        Dim myUserPrPoint As MxDrawUiPrPoint = New MxDrawUiPrPointClass
        myUserPrPoint.InitUserDraw(MxCommand._PickPoint)
        While True
            ' Any status other than a normal pick is resolved through the exit state in the Else
            ' branch.
            Dim myStatue As MCAD_McUiPrStatus = myUserPrPoint.go
            If myStatue = MCAD_McUiPrStatus.mcUiPrNormal Then
                listPt.Add(myUserPrPoint.value)
                If listPt.Count = 2 Then


                    Dim minPt As MxDrawPoint = New MxDrawPointClass
                    Dim maxPt As MxDrawPoint = New MxDrawPointClass
                    ' The flag ends up False when the first click is left of the second, and True
                    ' otherwise, including equal x. It is passed unchanged to GetEntityOfRect.
                    Dim isLeftToRight As Boolean = True
                    If listPt(0).x < listPt(1).x Then
                        isLeftToRight = False
                    End If
                    BelneVia.MxDbOperation.GetCoorPt(listPt(0), listPt(1), minPt, maxPt)

                    Dim listEnt As List(Of MxDrawEntity) = MxBase.MxGraphic.GraphicFilter.GetEntityOfRect(minPt, maxPt, "", Nothing, isLeftToRight, False)
                    If listEnt IsNot Nothing Then
                        Dim listSel As New List(Of MxDrawEntity)

                        For Each ent In listEnt
                            ' Skipping the command's own layer keeps earlier rectangles and number
                            ' labels out of later windows.
                            If ent.Layer = layerStr Then
                                Continue For
                            End If
                            If TypeOf ent Is MxDrawText Then

                                Dim entText As MxDrawText = ent
                                ' Each selected text's string is passed to RebarStringChangeSub
                                ' before the text is kept.
                                projDBManage.SystemDb.RebarStringChange.RebarStringChangeSub(entText.TextString)

                            End If

                            ' Highlighting marks the selection while picking continues; both the
                            ' cancel path and the final processing remove it.
                            ent.Highlight(True)
                            listSel.Add(ent)
                        Next

                        listSelectResult.Add(listSel)

                    End If

                    ' selNoChange is passed ByRef, so each window increments it. Starting at 1,
                    ' two windows are labelled 1 and 2 and leave it at 3, which is the value
                    ' passed to PickBoxChange.
                    AddHandle(minPt, maxPt, listPolylineHandle, selNoChange)


                    listPt.Clear()
                End If
            Else

                ' With no pending corner, a cancel-type state aborts the whole command. With one
                ' pending corner, it drops only that corner and picking resumes. Return and OK
                ' states leave the loop so the windows are processed.
                Select Case MxBase.MxCustomMethod.GetExitCommandState(projDBManage.DrawingCadObj)
                    Case MxBase.MxExitState.mxetCancel, MxBase.MxExitState.mxetCancelContinue, MxBase.MxExitState.mxetCancelReturn, MxBase.MxExitState.mxetClose
                        If listPt.Count = 0 Then

                            'clear the temp handle ent

                            If listPolylineHandle IsNot Nothing Then
                                For Each handle In listPolylineHandle

                                    If projDBManage.DrawingCadObj.HandleToObject(handle) IsNot Nothing Then

                                        Dim obj As Object = projDBManage.DrawingCadObj.HandleToObject(handle)
                                        If obj Is Nothing Then
                                            Continue For
                                        End If
                                        If TypeOf obj Is MxDrawEntity Then

                                            Dim ent As MxDrawEntity = obj
                                            ent.Erase()

                                        End If

                                    End If
                                Next
                            End If
                            listPolylineHandle.Clear()

                            For Each ent In listSelectResult
                                For Each entDetail In ent
                                    entDetail.Highlight(False)
                                Next

                            Next
                            ' The abort path restores the form the same way as a normal finish but
                            ' never calls PickBoxChange.
                            If inObjs.Count = 3 Then
                                Dim form As Form = inObjs(0)
                                form.Visible = True
                            Else
                                Dim form As Form = inObjs(0)
                                form.Show(CType(inObjs(1), Form))
                            End If
                            Exit Sub
                        Else
                            If listPt.Count = 1 Then

                                listPt.Clear()

                            Else
                            End If
                        End If
                    Case MxBase.MxExitState.mxetReturn, MxBase.MxExitState.mxetReturnContinue, MxBase.MxExitState.mxetOk
                        Exit While
                End Select

            End If
        End While

        Dim listData As New Collection

        For Each ent In listSelectResult

            Dim typeTwoCount As Integer = 0
            Dim selentCount As Integer = 0
            ' Point entities and lines whose GetLength2 is below 2 are removed. The index advances
            ' only when nothing is removed, so the item that shifts into the freed slot is still
            ' checked.
            While selentCount <= ent.Count - 1
                ent(selentCount).Highlight(False)
                If TypeOf ent.Item(selentCount) Is MxDrawPoint Then
                    ent.RemoveAt(selentCount)
                ElseIf TypeOf ent.Item(selentCount) Is MxDrawLine Then

                    If CType(ent.Item(selentCount), MxDrawLine).GetLength2 < 2 Then
                        ent.RemoveAt(selentCount)
                    Else
                        selentCount += 1
                    End If
                Else
                    selentCount += 1
                End If
            End While

            ' isPreByValue becomes MoveObj's isFloor flag. A window whose result is empty is not
            ' added, so listData can hold fewer entries than windows picked.
            Dim casList As List(Of Object) = MoveObj(ent, isPreByValue)
            If casList.Count > 0 Then
                listData.Add(casList)
            End If
        Next

        If listData.Count > 0 Then
            param.PickBoxChange(listData, listPolylineHandle, selNoChange)

        Else
            ' With nothing to report, the temporary rectangles and labels are erased, as on
            ' cancel.
            If listPolylineHandle IsNot Nothing Then
                For Each handle In listPolylineHandle

                    If projDBManage.DrawingCadObj.HandleToObject(handle) IsNot Nothing Then

                        Dim obj As Object = projDBManage.DrawingCadObj.HandleToObject(handle)
                        If obj Is Nothing Then
                            Continue For
                        End If
                        If TypeOf obj Is MxDrawEntity Then

                            Dim ent As MxDrawEntity = obj
                            ent.Erase()

                        End If

                    End If
                Next
            End If
            listPolylineHandle.Clear()
        End If

        If inObjs.Count = 3 Then
            Dim form As Form = inObjs(0)
            form.Visible = True
        Else
            Dim form As Form = inObjs(0)
            form.Show(CType(inObjs(1), Form))
        End If

    End Sub
    ''' <summary>
    ''' Draws the window outline as a closed polyline on layerStr, plus a text of selNum placed 1000
    ''' units left of the min corner. It records the handle of each one that ObjectIdToObject
    ''' resolves, then increments selNum for the next window.
    ''' </summary>
    Private Sub AddHandle(minPt As MxDrawPoint, maxPt As MxDrawPoint, ByRef listPolylineHandle As List(Of String), ByRef selNum As Integer)
        Dim pt1 As MxDrawPoint = New MxDrawPointClass

        Dim pt2 As MxDrawPoint = New MxDrawPointClass

        pt2.x = minPt.x
        pt2.y = maxPt.y

        pt1.x = maxPt.x
        pt1.y = minPt.y

        Dim localPts As MxDrawPoints = TwoLineToPs(minPt, pt1, pt2, maxPt)

        Dim localPolyline As MxDrawPolyline = MxBase.MxMath.PolylineUtil.NewPolyline(localPts, True)
        localPolyline.Lineweight = MCAD_LWEIGHT.mcLnWt030
        localPolyline.LineType = "LineTypePlaceholder"
        localPolyline.Layer = layerStr
        Dim tempObjId As Long = projDBManage.DrawingCadObj.DrawEntity(localPolyline)
        Dim obj2 As Object = projDBManage.DrawingCadObj.ObjectIdToObject(tempObjId)
        If obj2 IsNot Nothing Then

            Dim ent As MxDrawEntity = obj2
            listPolylineHandle.Add(ent.handle)

        End If

        Dim pt3 As MxDrawPoint = New MxDrawPointClass
        pt3.x = minPt.x - 1000
        pt3.y = minPt.y
        Dim text1 As MxDrawText = MxBase.MxGraphic.GraphicConstruct.ConstructText(selNum, pt3, 0, 1000)
        text1.Layer = layerStr
        tempObjId = projDBManage.DrawingCadObj.DrawEntity(text1)
        obj2 = projDBManage.DrawingCadObj.ObjectIdToObject(tempObjId)
        If obj2 IsNot Nothing Then

            Dim ent As MxDrawEntity = obj2
            listPolylineHandle.Add(ent.handle)

        End If

        selNum += 1

    End Sub
    ''' <summary>
    ''' GetBaseData fills four typed lists from the selection, and only what it puts there is
    ''' returned, ordered as lines, arcs, texts, circles. With isFloor set, AddBoundLine may first
    ''' append four lines.
    ''' </summary>
    Private Function MoveObj(selobj As List(Of MxDrawEntity), isFloor As Boolean) As List(Of Object)

        Dim listDataLine As New List(Of MxDrawLine)
        Dim listDataArc As New List(Of MxDrawArc)
        Dim listDataText As New List(Of MxDrawText)
        Dim listDataCirle As New List(Of MxDrawCircle)
        GetBaseData(selobj, listDataLine, listDataArc, listDataText, listDataCirle)
        If isFloor Then

            AddBoundLine(listDataLine)


        End If

        Dim listRes As New List(Of Object)
        listRes.AddRange(listDataLine)
        listRes.AddRange(listDataArc)
        listRes.AddRange(listDataText)
        listRes.AddRange(listDataCirle)
        Dim min As MxDrawPoint = New MxDrawPointClass
        Dim max As MxDrawPoint = New MxDrawPointClass
        ' Finds the smallest min x and min y over all bounding boxes, seeded from the first entity
        ' and skipping boxes that come back Nothing. Every entity is then moved from that point to
        ' (100,100). For example, a smallest corner of (5300,2100) shifts everything by
        ' (-5200,-2000).
        If listRes.Count > 0 Then

            CType(listRes(0), MxDrawEntity).GetBoundingBox(min, max)
            Dim x As Double = min.x
            Dim y As Double = min.y


            For i As Integer = 0 To listRes.Count - 1
                Dim minPt As MxDrawPoint = New MxDrawPointClass
                Dim maxPt As MxDrawPoint = New MxDrawPointClass
                CType(listRes(i), MxDrawEntity).GetBoundingBox(minPt, maxPt)

                If minPt Is Nothing OrElse maxPt Is Nothing Then
                    Continue For
                End If

                If minPt.x < x Then
                    x = minPt.x
                End If
                If minPt.y < y Then
                    y = minPt.y
                End If
            Next


            Dim movePt As MxDrawPoint = New MxDrawPointClass
            movePt.x = x
            movePt.y = y
            Dim stepPt As MxDrawPoint = New MxDrawPointClass
            stepPt.x = 100
            stepPt.y = 100
            For Each ent As MxDrawEntity In listRes
                ent.Move(movePt, stepPt)
            Next
        End If


        Return listRes


    End Function


    ''' <summary>
    ''' Groups lines into families parallel, within 0.001, to a family's first line, which serves as
    ''' the key. From the first pair of mutually perpendicular families it appends four lines
    ''' forming a rectangle slightly inside their extent.
    ''' </summary>
    Private Sub AddBoundLine(ByRef listLine As List(Of MxDrawLine))
        Dim dicList As New Dictionary(Of MxDrawLine, List(Of MxDrawLine))
        For Each line1 In listLine

            If dicList.Count = 0 Then
                Dim list1 As New List(Of MxDrawLine)
                list1.Add(line1)
                dicList.Add(line1, list1)
            Else


                Dim i As Integer = 0
                For Each kv In dicList

                    If MxBase.MxMath.GeometryMath.IsParallel(line1.StartPoint,
                                                             line1.EndPoint,
                                                             kv.Key.StartPoint,
                                                             kv.Key.EndPoint,
                                                             0.001,
                                                             False) Then
                        kv.Value.Add(line1)
                        Exit For

                    Else
                        ' A new family is started only after the line has failed against the last
                        ' key; otherwise it joins the first parallel family found.
                        If i = dicList.Count - 1 Then
                            Dim list1 As New List(Of MxDrawLine)
                            list1.Add(line1)
                            dicList.Add(line1, list1)
                            Exit For
                        End If
                    End If

                    i += 1
                Next

            End If
        Next


        Dim olistLineSelect As New List(Of MxDrawLine)
        For Each kv In dicList

            For Each kv2 In dicList

                If MxBase.MxMath.GeometryMath.IsTwoLineVerticle(kv.Key.StartPoint,
                                                                kv.Key.EndPoint,
                                                                kv2.Key.StartPoint,
                                                                kv2.Key.EndPoint
                                                                ) Then


                    Dim list1 As List(Of MxDrawLine) = kv.Value
                    Dim list2 As List(Of MxDrawLine) = kv2.Value

                    ' The longest member of each family, by GetLength2, stands for that family.
                    Dim maxLine1 As MxDrawLine = list1.OrderBy(Function(l)
                                                                   Return l.GetLength2
                                                               End Function).LastOrDefault

                    Dim maxLine2 As MxDrawLine = list2.OrderBy(Function(l)
                                                                   Return l.GetLength2
                                                               End Function).LastOrDefault

                    Dim pt1X As Double
                    Dim pt2X As Double
                    Dim pt1Y As Double
                    Dim pt2Y As Double

                    ' Whichever longest line has an x span under 5 supplies the Y range, and the
                    ' other supplies the X range. If neither line qualifies, all four values stay
                    ' 0.
                    If Math.Abs(maxLine1.StartPoint.x - maxLine1.EndPoint.x) < 5 Then

                        pt1X = maxLine2.StartPoint.x
                        pt2X = maxLine2.EndPoint.x

                        pt1Y = maxLine1.StartPoint.y
                        pt2Y = maxLine1.EndPoint.y


                    ElseIf Math.Abs(maxLine2.StartPoint.x - maxLine2.EndPoint.x) < 5 Then
                        pt1X = maxLine1.StartPoint.x
                        pt2X = maxLine1.EndPoint.x

                        pt1Y = maxLine2.StartPoint.y
                        pt2Y = maxLine2.EndPoint.y

                    End If

                    ' Both ends move inward, by 100 in X and 10 in Y, whichever end is larger. For
                    ' example, x 0..3000 becomes 100..2900 and y 500..0 becomes 490..10. Equal
                    ' ends fall to the Else branch and move apart.
                    Dim ptMidX As Double = (pt1X + pt2X) / 2
                    If pt1X < ptMidX Then
                        pt1X = pt1X + 100
                        pt2X = pt2X - 100
                    Else
                        pt1X = pt1X - 100
                        pt2X = pt2X + 100
                    End If


                    Dim ptMidY As Double = (pt1Y + pt2Y) / 2
                    If pt1Y < ptMidY Then
                        pt1Y = pt1Y + 10
                        pt2Y = pt2Y - 10
                    Else
                        pt1Y = pt1Y - 10
                        pt2Y = pt2Y + 10
                    End If


                    ' SN, SF, EN and EF are the four corners (x1,y1), (x1,y2), (x2,y1) and
                    ' (x2,y2), joined by the four lines into a closed rectangle.
                    Dim ptSN As MxDrawPoint = New MxDrawPointClass
                    ptSN.x = pt1X
                    ptSN.y = pt1Y
                    Dim ptSF As MxDrawPoint = New MxDrawPointClass
                    ptSF.x = pt1X
                    ptSF.y = pt2Y
                    Dim ptEN As MxDrawPoint = New MxDrawPointClass
                    ptEN.x = pt2X
                    ptEN.y = pt1Y
                    Dim ptEF As MxDrawPoint = New MxDrawPointClass
                    ptEF.x = pt2X
                    ptEF.y = pt2Y

                    Dim Line1 As MxDrawLine = New MxDrawLineClass
                    Line1.StartPoint = ptSN
                    Line1.EndPoint = ptSF
                    Dim Line2 As MxDrawLine = New MxDrawLineClass
                    Line2.StartPoint = ptSN
                    Line2.EndPoint = ptEN
                    Dim Line3 As MxDrawLine = New MxDrawLineClass
                    Line3.StartPoint = ptEF
                    Line3.EndPoint = ptEN
                    Dim Line4 As MxDrawLine = New MxDrawLineClass
                    Line4.StartPoint = ptSF
                    Line4.EndPoint = ptEF
                    listLine.Add(Line1)
                    listLine.Add(Line2)
                    listLine.Add(Line3)
                    listLine.Add(Line4)
                    ' Only the first perpendicular pair produces a rectangle. If no pair is
                    ' perpendicular, listLine is returned unchanged.
                    Exit Sub

                End If
            Next
        Next

    End Sub

End Class
