' Handles the drawing and editing events for a custom entity that marks a door or window opening
' in a wall. Most handlers read the entity's insertion point stored under 埃服服服, resolve the wall
' from the handle in extended data 埃服服服拆, and ask XComponentParam for that wall's angle and width.
' Explode draws the outline and an optional name label, and extents come from an outline box. Grip
' handlers expose the point plus bound points and keep dragged points on the wall. Each handler
' that looks up the wall exits quietly when the handle no longer resolves.
Imports MxDrawXLib
Imports RaldaZa.MxBase.MxMath

Namespace TalteTro
Friend Class Cx_DoorWindowHoleCustomEntityEvent
    Inherits BaseCxCustomEntityEvent

    Public Sub New(ByVal mDbm As DbManager, ByVal cadobj As AxMxDrawXLib.AxMxDrawX)
        MyBase.New(mDbm, cadobj)

    End Sub

    ''' <summary>
    ''' Explode returns nothing; it draws straight through e.pDraw. The outline is placed at the
    ''' insertion point, rotated by the wall angle after GetLevelRadian, and sized from the wall
    ''' width and the symbol's width.
    ''' </summary>
    Public Overrides Sub CxCustom_Explode(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_ExplodeEvent)

        Dim vPnt As MxDrawPoint = cus.GetPoint(埃服服服)
        Dim wallObj As Object = CadObj.HandleToObject(cus.GetxDataString2(埃服服服拆, 0))


        If wallObj Is Nothing Then
            Exit Sub
        End If
        Dim wallEnt As MxDrawEntity = wallObj
        Dim wallObjectId As Long = wallEnt.ObjectID
        If 0 = wallObjectId Then
            Exit Sub
        End If

        Dim angle As Double = XComponentParam.GetCurveComponentAng(CadObj, wallObjectId)
        angle = GeometryMath.GetLevelRadian(angle)
        Dim Wth As Double = XComponentParam.GetCurveComponentWith(CadObj, wallObjectId)



        Dim sy As CustomXSymble = CustomXSymble.Create(CadObj, cus)
        If sy Is Nothing Then
            Exit Sub
        End If
        Dim myDraw As MxDrawWorldDraw = e.pDraw

        ' Only SyDoor gets the door profile. Any other element guid, or an unset one, is drawn as
        ' a window.
        If sy.ElementGuid = EXElementGuid.SyDoor Then
            Dim Doorply = CreateGraphy.GetDoorProfile(Wth, sy.Width, vPnt, angle)
            myDraw.DrawEntity(Doorply)
        Else
            Dim Windowply = CreateGraphy.GetWindowProfile(Wth, sy.Width, vPnt, angle)
            myDraw.DrawEntity(Windowply)
        End If

        Dim strName = sy.FullName
        If strName.Length > 0 AndAlso sy.DiplayFullName Then
            Dim textHeight = 100.0
            ' An angle within 0.001 of π is reset to 0 so the label is not drawn upside down. That
            ' reset angle is also the one used below for the offset direction and the text
            ' rotation.
            If Math.Abs(angle - Math.PI) < 0.001 Then angle = 0.0
            ' The label sits perpendicular to the wall, half the wall width plus 2 from the
            ' insertion point. For example, a 240 wide wall puts it 122 away.
            Dim txtPos = GeometryMath.GetExtendPoint(vPnt, GeometryMath.AddRadian(angle, Math.PI / 2), Wth / 2 + 2)
            myDraw.DrawText(txtPos.x, txtPos.y, strName, textHeight, GeometryMath.RadianToAngle(angle), MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter, MCAD_McVerticalAlignment.mcVerticalAlignmentBottom)
        End If
    End Sub
    ''' <summary>
    ''' Here the width comes from the property named by the string under 埃服服服叁, defaulting to 0. The
    ''' box is always built from the window profile at the wall angle without GetLevelRadian.
    ''' </summary>
    Public Overrides Sub CxCustom_getGeomExtents(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGeomExtentsEvent)
        Dim vPnt As MxDrawPoint = cus.GetPoint(埃服服服)
        Dim wallObj As Object = CadObj.HandleToObject(cus.GetxDataString2(埃服服服拆, 0)) '墙对象

        If wallObj Is Nothing Then
            Exit Sub
        End If
        Dim wallEnt As MxDrawEntity = wallObj
        Dim wallObjectId As Long = wallEnt.ObjectID
        Dim angle As Double = XComponentParam.GetCurveComponentAng(CadObj, wallObjectId)

        Dim Wth As Double = XComponentParam.GetCurveComponentWith(CadObj, wallObjectId)
        Dim w As Double
        w = XComponentParam.GetXSymbleProAsDouble(CadObj, cus.GetString(埃服服服叁), 0)

        Dim ply As MxDrawPolyline = CreateGraphy.GetWindowProfile(Wth, w, vPnt, angle)


        ' Item 0 gives the minimum corner and item 1 the maximum corner of the box.
        Dim rect = ply.GetBoundingBox2()
        e.dMinX = rect.Item(0).x
        e.dMinY = rect.Item(0).y
        e.dMaxX = rect.Item(1).x
        e.dMaxY = rect.Item(1).y


    End Sub
    ''' <summary>
    ''' 获取关键点, 门窗洞口的工具点只有墙的定位点
    ''' </summary>
    ''' <param name="cusEntity"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CxCustom_getGripPoints(cusEntity As MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getGripPointsEvent)
        Dim vPnt As MxDrawPoint = cusEntity.GetPoint(埃服服服)
        ' The insertion point is always the first grip. Every early exit releases this COM resbuf
        ' and leaves e.pOk unset.
        Dim res As MxDrawResbuf = New MxDrawResbuf
        res.AddPoint(vPnt)
        Dim wallObj As Object = CadObj.HandleToObject(cusEntity.GetxDataString2(埃服服服拆, 0))
        If wallObj Is Nothing Then
            Marshal.ReleaseComObject(res)
            Exit Sub
        End If
        Dim wallEnt As MxDrawEntity = wallObj
        Dim wallObjectId As Long = wallEnt.ObjectID
        If 0 = wallObjectId Then
            Marshal.ReleaseComObject(res)
            Exit Sub
        End If

        Dim angle As Double = XComponentParam.GetCurveComponentAng(CadObj, wallObjectId)
        angle = GeometryMath.GetLevelRadian(angle)
        Dim Wth As Double = XComponentParam.GetCurveComponentWith(CadObj, wallObjectId)
        '加两个点上去拖动的时候自动更新其位置
        Dim sy As CustomXSymble = CustomXSymble.Create(CadObj, cusEntity)
        If sy Is Nothing Then
            Marshal.ReleaseComObject(res)
            Exit Sub
        End If
        ' This builds a line across the wall through the point, reaching half the wall width to
        ' each side. The bound points are offset from it by half the symbol width and become the
        ' extra grips.
        Dim Linepts() As MxDrawPoint = GeometryMath.GetPedalLine(vPnt, angle, Wth / 2, Wth / 2)
        Dim vPnts As MxDrawPoints = GeometryMath.GetLineBoundPoints(Linepts(0), Linepts(1), sy.Width / 2)

        For i = 0 To vPnts.Count - 1
            res.AddPoint(vPnts.Item(i))
        Next


        ' The result reaches the control through SetEventRetEx, and pOk = 1 marks it as supplied.
        ' The resbuf can then be released.
        CadObj.SetEventRetEx(res)
        Marshal.ReleaseComObject(res)
        e.pOk = 1
    End Sub

    Public Overrides Sub CxCustom_getOsnapPoints(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_getOsnapPointsEvent)
        MyBase.CxCustom_getOsnapPoints(cus, e)
    End Sub

    ''' <summary>
    ''' Whichever grip is dragged, only the insertion point moves. The offset is added, and the
    ''' point is dropped perpendicular onto the wall's location segment when it projects onto it.
    ''' Otherwise it snaps to the nearer endpoint, with ties going to the start. For example, a
    ''' segment from (0,0) to (1000,0) with a point moved to (1200,50) gives (1000,0).
    ''' </summary>
    Public Overrides Sub CxCustom_moveGripPointsAt(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_moveGripPointsAtEvent)
        Dim wallObj As Object = CadObj.HandleToObject(cus.GetxDataString2(埃服服服拆, 0))
        If wallObj Is Nothing Then
            Exit Sub
        End If

        Dim wallEnt As MxDrawCustomEntity = wallObj
        Dim wallPolyObject As MxDrawPolyline = XComponentParam.GetCurveComponentLocation(wallEnt)

        Dim pnt As MxDrawPoint = cus.GetPoint(埃服服服)
        pnt.x += e.dOffsetX
        pnt.y += e.dOffsetY
        If GeometryMath.IsPointProjectOnSegment(pnt, wallPolyObject.GetStartPoint, wallPolyObject.GetEndPoint) Then
            pnt = GeometryMath.GetPedalPoint(pnt, wallPolyObject.GetStartPoint, wallPolyObject.GetEndPoint)
        Else
            If wallPolyObject.GetStartPoint.DistanceTo(pnt) > wallPolyObject.GetEndPoint.DistanceTo(pnt) Then
                pnt = wallPolyObject.GetEndPoint
            Else
                pnt = wallPolyObject.GetStartPoint
            End If
        End If
        cus.SetPoint(埃服服服, pnt)

    End Sub

    ''' <summary>
    ''' Only the stored point is transformed. Angle and width are re-read from the wall on each
    ''' draw.
    ''' </summary>
    Public Overrides Sub CxCustom_transformBy(cus As MxDrawXLib.MxDrawCustomEntity, e As AxMxDrawXLib._DMxDrawXEvents_CustomEntity_transformByEvent)
        Dim pnt As MxDrawPoint = cus.GetPoint(埃服服服)
        pnt.TransformBy(e.pMatXform)
        cus.SetPoint(埃服服服, pnt)
    End Sub

End Class
End Namespace
