' Draws a reference grid with dimension labels into an MxDraw control and later removes it, and
' separately explodes a tagged entity into its parts. drawBaseLine builds the grid lines, adds
' aligned dimensions along the x and y axes, puts everything on one named layer and records each
' entity handle in lisbaseLine. eraseBaseLine uses those handles to erase whatever is still in the
' drawing and then empties the list, so both calls must use the same instance.
' MarkEntitysWithExplode is shared and does not touch that list.
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer

Public Class ToolFunc

    Dim BaseLaterStr As String = GetStringResByID(LngStrResID_8200)

    '基准线颜色
    Dim BaseMapColor As New MxDrawXLib.MxDrawMcCmColor
    Dim newDimlineColor As New MxDrawXLib.MxDrawMcCmColor


    ''' <summary>
    ''' Handles pile up across calls of drawBaseLine and are only cleared by eraseBaseLine.
    ''' </summary>
    Public lisbaseLine As New List(Of String)

    Public Sub drawBaseLine(ByVal CurrCadObj As AxMxDrawXLib.AxMxDrawX, ByVal disXstr As String, ByVal numXstr As String, ByVal disYstr As String, ByVal numYstr As String)
        BaseMapColor.SetRGB(255, 0, 0)
        newDimlineColor.SetRGB(0, 255, 0)

        ' CInt throws on non-numeric text. For example, disX=100, numX=3 and disY=50, numY=2 give
        ' a grid 300 wide and 100 high.
        Dim disX As Integer = CInt(disXstr)
        Dim numX As Integer = CInt(numXstr)
        Dim disY As Integer = CInt(disYstr)
        Dim numY As Integer = CInt(numYstr)



        Dim lisVerLine As New List(Of MxDrawXLib.MxDrawLine)
        ' The loop runs numX+1 times so that both borders are included: x=0, 100, 200 and 300 in
        ' the example, each line running from y=0 to disY*numY.
        For i = 0 To numX
            Dim newline As New MxDrawXLib.MxDrawLine
            Dim pt1 As New MxDrawXLib.MxDrawPoint
            Dim pt2 As New MxDrawXLib.MxDrawPoint
            pt1.X = 0 + disX * i
            pt1.Y = 0
            pt2.X = 0 + disX * i
            pt2.Y = disY * numY
            newline.StartPoint = pt1
            newline.EndPoint = pt2
            lisVerLine.Add(newline)
        Next


        Dim lisHorLine As New List(Of MxDrawXLib.MxDrawLine)
        ' Each horizontal line spans the full grid width disX*numX, at y=0, 50 and 100 in the
        ' example.
        For i = 0 To numY
            Dim newline As New MxDrawXLib.MxDrawLine
            Dim pt1 As New MxDrawXLib.MxDrawPoint
            Dim pt2 As New MxDrawXLib.MxDrawPoint
            pt1.X = 0
            pt1.Y = 0 + disY * i
            pt2.X = disX * numX
            pt2.Y = 0 + disY * i
            newline.StartPoint = pt1
            newline.EndPoint = pt2
            lisHorLine.Add(newline)
        Next

        '这里需要按照字符串创建图层，不能按照颜色创建图层
        LayerOperate.CreateLayer(CurrCadObj, BaseLaterStr, Nothing, False)

        ' There is one dimension per cell along the x axis. For i=1 it measures 100..200, and its
        ' text point sits at the cell midpoint (150, -25), a quarter cell below the axis.
        For i = 0 To numX - 1
            '标注x轴，横线
            Dim pt1 As New MxDrawXLib.MxDrawPoint
            Dim pt2 As New MxDrawXLib.MxDrawPoint
            pt1.X = 0 + disX * i
            pt1.Y = 0

            pt2.X = 0 + disX * (i + 1)
            pt2.Y = 0

            Dim id As Long = CurrCadObj.DrawDimAligned(pt1.X, pt1.Y, pt2.X, pt2.Y, 0 + disX * i + disX / 2, -disX / 4)
            Dim newdimline As MxDrawXLib.MxDrawDimAligned = CurrCadObj.ObjectIdToObject(id)
            newdimline.DimensionStyle = GetStringResByID(LngStrResID_8770) '样式
            newdimline.TrueColor = newDimlineColor '颜色
            '将新尺寸添加到新图层
            newdimline.Layer = BaseLaterStr
            lisbaseLine.Add(newdimline.handle)
        Next

        ' This is the same scheme for the y axis, with the text point placed disY/4 to the left of
        ' the axis at the midpoint of each cell.
        For i = 0 To numY - 1
            '标注y轴，竖线
            Dim pt1 As New MxDrawXLib.MxDrawPoint
            Dim pt2 As New MxDrawXLib.MxDrawPoint
            pt1.X = 0
            pt1.Y = 0 + disY * i

            pt2.X = 0
            pt2.Y = 0 + disY * (i + 1)

            Dim id As Long = CurrCadObj.DrawDimAligned(pt1.X, pt1.Y, pt2.X, pt2.Y, -disY / 4, 0 + disY * i + disY / 2)
            Dim newdimline As MxDrawXLib.MxDrawDimAligned = CurrCadObj.ObjectIdToObject(id)
            newdimline.DimensionStyle = GetStringResByID(LngStrResID_8770) '样式
            newdimline.TrueColor = newDimlineColor '颜色
            '将新尺寸添加到新图层
            newdimline.Layer = BaseLaterStr
            lisbaseLine.Add(newdimline.handle)
        Next

        '原竖线，已位置为准
        For Each line In lisVerLine
            ' The grid lines are only added to the drawing here, after the dimensions, and each
            ' one gets a draw-order value of 1.
            Dim id As Long = CurrCadObj.DrawEntity(line)
            CurrCadObj.SetEntityDrawOrder(id, 1)

            ' Colour and layer are set on the drawing object fetched by its id, not on the
            ' template line held in the list.
            Dim newline As MxDrawXLib.MxDrawLine = CurrCadObj.ObjectIdToObject(id)
            newline.TrueColor = BaseMapColor
            newline.Layer = BaseLaterStr
            lisbaseLine.Add(newline.handle)
        Next

        '原横线，已位置为准
        For Each line In lisHorLine
            Dim id As Long = CurrCadObj.DrawEntity(line)
            CurrCadObj.SetEntityDrawOrder(id, 1)

            Dim newline As MxDrawXLib.MxDrawLine = CurrCadObj.ObjectIdToObject(id)
            newline.TrueColor = BaseMapColor
            newline.Layer = BaseLaterStr
            lisbaseLine.Add(newline.handle)
        Next


        ' The refresh makes the new entities appear in the control.
        CurrCadObj.Refresh()
    End Sub

    Public Sub eraseBaseLine(ByVal CurrCadObj As AxMxDrawXLib.AxMxDrawX)
        If lisbaseLine IsNot Nothing Then
            For Each hand In lisbaseLine
                ' Handles whose entity no longer exists return Nothing and are skipped. Only lines
                ' and aligned dimensions are erased.
                If CurrCadObj.HandleToObject(hand) IsNot Nothing Then
                    Dim oReaObj As Object = CurrCadObj.HandleToObject(hand)
                    If IsNothing(oReaObj) Then Continue For
                    If TypeOf oReaObj Is MxDrawXLib.MxDrawLine Then
                        Dim oLine As MxDrawXLib.MxDrawLine = oReaObj
                        oLine.Erase()
                    ElseIf TypeOf oReaObj Is MxDrawXLib.MxDrawDimAligned Then
                        Dim oDimline As MxDrawXLib.MxDrawDimAligned = oReaObj
                        oDimline.Erase()
                    End If
                End If
            Next
        End If
        ' The list is cleared even when some handles were not found, so a second call erases
        ' nothing.
        lisbaseLine.Clear()
    End Sub

    '返回炸开的图元
    Public Shared Function MarkEntitysWithExplode(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entity As MxDrawXLib.MxDrawEntity) As List(Of MxDrawXLib.MxDrawEntity)
        Dim lstEntitys As New List(Of MxDrawXLib.MxDrawEntity)
        If entity IsNot Nothing Then

            ' An entity with no nonzero parent id in its xdata is not exploded, and an empty list
            ' is returned.
            Dim nParentID As Integer = entity.GetxDataLong2(EntityTreeParentArcX, 0)
            If nParentID = 0 Then
                Return lstEntitys
            End If

            Dim rb As New MxDrawXLib.MxDrawResbuf()
            rb.AddObjectId(entity.ObjectID)

            '炸开实体 
            Dim rb1 As MxDrawXLib.MxDrawResbuf = mxCadObj.CallEx("mxdrawmctransplantexplodeobject", rb)
            Dim sname As String = rb1.AtString(0)

            If rb1.AtString(0) = "1" Then
                entity.Erase()
                For i = 1 To rb1.Count - 1
                    Dim ent As MxDrawXLib.MxDrawEntity = rb1.AtObject(i)
                    If Not ent Is Nothing Then

                        ' Each piece inherits the original's parent id, so it stays linked after
                        ' the original is erased.
                        ent.SetxDataLong(EntityTreeParentArcX, 0, nParentID)

                        lstEntitys.Add(ent)
                    End If

                Next

            End If

        End If
        Return lstEntitys

    End Function

End Class
