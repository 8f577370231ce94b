' Stores and redraws the reinforcement layout of one column instance on an MxDraw drawing. Its
' persistent state lives as keyed values on the host custom entity mCus: the edge outline, counted
' and indexed lists of LongitudinalRebar and HoopingRebar records, and the handles of the separate
' CxSymbleRebar entities drawn for texts, Bhc edges, rebar points and hoops. Drawing runs from the
' stored outline to an inset polyline (GetBhcPolyline), then to a Bhc circle or ordered Bhc lines
' (GetListBhcLine), then to rebar points placed by edge index and proportion, and finally to hoops
' that join those points by rebar id. Edits change the stored lists, then erase and redraw the
' dependent entities and rewrite their handles. Value writes on an entity are wrapped in
' BeginSetValue/EntSetValue.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports RaldaZa.MxBase.MxMath
Imports FenreNexCommon.Execute
Imports FenreNexCommon.Geometry
Imports RenraRio.Rebar
Imports RenraRio.XDbSymble

Namespace XDbInstance
Public Class XInstanceColumnRebar
    Inherits XInstance

    ''' <summary>
    ''' pB, pH and pR hold the rounded width, length and radius that RefreshFullName computes, and
    ''' ZoomMe copies them to matching floor symbols. Each is set only in its own shape branch, so a
    ''' value from an earlier shape stays until it is overwritten. Several methods declare a local
    ''' or parameter named pH that shadows this field.
    ''' </summary>
    Private pB As Integer
    Private pH As Integer
    Private pR As Integer
    ''' <summary>
    ''' Shared by all instances. GetListBhcLine sets both base lines from the bounding-box minimum
    ''' of the Bhc polyline, 100000 long along +x and +y, and Sort2 reads them. Sort2 therefore
    ''' depends on a prior GetListBhcLine call, and the most recent call's values apply to every
    ''' instance.
    ''' </summary>
    Private Shared baseLine1 As MxDrawLine
    Private Shared baseLine2 As MxDrawLine

    ''' <summary>
    ''' Fixed type identifier returned for this instance kind.
    ''' </summary>
    Public Overrides Function GetGuid() As Integer
        Return 10023
    End Function

    ''' <summary>
    ''' The properties below keep no field of their own. Each reads or writes a named value on mCus,
    ''' so it persists with the host entity. Browsable(False) hides them from a PropertyGrid.
    ''' </summary>
    <Browsable(False)>
    Public Property mDrawingId As Long
        Get
            ' mDrawingId feeds the layer name "Layer<id>-Symbles" given to every entity drawn
            ' here.
            Return mCus.GetLongPtr("mDrawingId")
        End Get
        Set(value As Long)
            mCus.SetLongPtr("mDrawingId", value)
        End Set
    End Property
    ''' <summary>
    ''' IsNeedMove compares TextPosion, with tolerance 1, together with mName to find duplicate
    ''' instances.
    ''' </summary>
    <Browsable(False)>
    Public Property TextPosion As MxDrawPoint
        Get
            Return mCus.GetPoint("TextPosion")
        End Get
        Set(value As MxDrawPoint)
            mCus.SetPoint("TextPosion", value)
        End Set
    End Property
    ''' <summary>
    ''' Comma-separated floor ids; GetListFloorId parses them and DeleteFloor rewrites them.
    ''' </summary>
    <Browsable(False)>
    Public Property mFloorId As String
        Get
            Return mCus.GetString("mFloorId")
        End Get
        Set(value As String)
            mCus.SetString("mFloorId", value)
        End Set
    End Property
    <Browsable(False)>
    Public Property mName As String
        Get
            Return mCus.GetString("mName")
        End Get
        Set(value As String)
            mCus.SetString("mName", value)
        End Set
    End Property
    ''' <summary>
    ''' Written by RefreshFullName. ZoomMe captures the value before refreshing it, so it can match
    ''' floor symbols that still carry the old name.
    ''' </summary>
    <Browsable(False)>
    Public Property mFullName As String
        Get
            Return mCus.GetString("mFullName")
        End Get
        Set(value As String)
            mCus.SetString("mFullName", value)
        End Set
    End Property
    ''' <summary>
    ''' Within this class it is written only by UpEncryptionArea, after a regex match.
    ''' </summary>
    <Browsable(False)>
    Public Property mEncryptionArea As String
        Get
            Return mCus.GetString("mEncryptionArea")
        End Get
        Set(value As String)
            mCus.SetString("mEncryptionArea", value)
        End Set
    End Property

    ''' <summary>
    ''' Entries that fail IsNumeric and zero ids are skipped, so "3,,0,5" yields [3, 5].
    ''' </summary>
    Public Function GetListFloorId() As List(Of Integer)
        Dim listFloor As New List(Of Integer)
        Dim listStr As String() = mFloorId.Split(","c)
        For Each pfloorStr As String In listStr
            If Not IsNumeric(pfloorStr) Then Continue For
            Dim floorId As Integer = CInt(pfloorStr)
            If floorId = 0 Then Continue For
            listFloor.Add(floorId)
        Next
        Return listFloor
    End Function

    Public Sub DeleteFloor(ByVal deleteF As Integer)
        ' List.Remove drops only the first occurrence of deleteF. If the id is absent, the string
        ' is still rebuilt, which also drops any non-numeric or zero entries.
        Dim listFloor As List(Of Integer) = GetListFloorId()
        If listFloor.Contains(deleteF) Then
            listFloor.Remove(deleteF)
        End If
        Dim str As String = ""
        For Each p As Integer In listFloor
            str += "," + CStr(p)
        Next
        ' Every id is written with a leading comma, which Mid(str, 2) strips. [3, 5] minus 3 gives
        ' ",5" and then "5"; an empty list stays "".
        If str <> "" Then str = Mid(str, 2)
        mFloorId = str
        ' Calls AssertWriteEnabled on the floor-id text entity, if its handle still resolves, so
        ' it reflects the new value.
        AssertType("mFloorIdTextCus")
    End Sub

    '设置绑定边
    Public Sub SetEageLine(ByVal eageLine As MxDrawPolyline)
        ' A circular outline is stored as centre and radius with IsCircleLine=1. Any other outline
        ' is stored as per-vertex point and bulge plus a vertex count. Keys left beyond the new
        ' count by an earlier, longer outline stay on the entity, but readers stop at
        ' eageLineNumVerts.
        mCus.BeginSetValue()
        If PolylineUtil.IsCircle(eageLine) Then
            Dim circle As MxDrawCircle = PolylineUtil.ToCircle(eageLine)
            mCus.SetLong("IsCircleLine", 1)
            mCus.SetPoint("CircleCenter", circle.Center)
            mCus.SetDouble("CircleRadius", circle.Radius)
        Else
            mCus.SetLong("IsCircleLine", 0)
            For i As Integer = 0 To eageLine.NumVerts - 1
                mCus.SetPoint("eageLinePoint" + CStr(i), eageLine.GetPointAt(i))
                mCus.SetDouble("eageLineBulge" + CStr(i), eageLine.GetBulgeAt(i))
            Next
            mCus.SetLong("eageLineNumVerts", eageLine.NumVerts)
        End If
        mCus.EntSetValue()
    End Sub
    '边
    Public Function GetEageLine() As MxDrawPolyline
        ' Rebuilds the outline from the keys SetEageLine wrote. A non-circle with no stored
        ' vertices returns Nothing, so GetMinPt, GetCenterPt, ZoomMe and the draw path need
        ' SetEageLine to have run first. An IsCircleLine value other than 0 or 1 returns the empty
        ' polyline.
        Dim returnEageLine As New MxDrawPolyline
        Dim isCircle As Integer = mCus.GetLong("IsCircleLine")
        If isCircle = 0 Then
            Dim numEageline As Integer = mCus.GetLong("eageLineNumVerts")
            If numEageline = 0 Then Return Nothing
            For i As Integer = 0 To numEageline - 1
                Dim pt As MxDrawPoint = mCus.GetPoint("eageLinePoint" + CStr(i))
                Dim bulge As Double = mCus.GetDouble("eageLineBulge" + CStr(i))
                returnEageLine.AddVertexAt(pt, bulge)
            Next
        ElseIf isCircle = 1 Then
            Dim circleCenter As MxDrawPoint = mCus.GetPoint("CircleCenter")
            Dim circleRadius As Double = mCus.GetDouble("CircleRadius")
            Dim circle As MxDrawCircle = GraphicConstruct.ConstructCircle(circleCenter, circleRadius)
            ' A stored circle comes back converted to a polyline, so callers handle one type;
            ' PolylineUtil.IsCircle later recognises it again.
            returnEageLine = PolylineUtil.NewPolyline(circle)
        End If
        Return returnEageLine
    End Function
    '边缩小后的封闭线
    Public Function GetBhcPolyline() As MxDrawPolyline
        ' ScalePolyline with -20 produces the shrunken outline on which Bhc edges and rebar points
        ' are built.
        Dim e As MxDrawPolyline = GetEageLine()
        Return PolylineUtil.ScalePolyline(e, -20)
    End Function
    '边最小点
    Public Function GetMinPt() As MxDrawPoint
        ' Lower-left corner of the outline's bounding box. IsNeedMove compares these corners to
        ' detect instances stacked on the same spot.
        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        Dim eageLine As MxDrawPolyline = GetEageLine()
        eageLine.GetBoundingBox(minPt, maxPt)
        Return minPt
    End Function

    ''' <summary>
    ''' Resolves collisions with the other instances in m_DbM.mXSymbleColumnRebar. An instance with
    ''' the same TextPosion (within 1) and the same mName counts as a duplicate: it is removed from
    ''' the caller's list and from the shared list, then fully erased. Otherwise, each instance
    ''' whose bounding-box minimum equals this one's current candidate corner pushes the candidate
    ''' 500 to the right. Every hit restarts the scan, because the shared list may have changed and
    ''' an earlier instance may now match the shifted corner.
    ''' </summary>
    Public Sub IsNeedMove(ByRef listXInstanceColumnRebar As List(Of XInstanceColumnRebar))
        Dim eageLine As MxDrawPolyline = GetEageLine()
        Dim minPt As MxDrawPoint = GetMinPt()
        Dim maxX As Integer = 0
        Dim isRecheck As Boolean = True
        While isRecheck
            isRecheck = False
            For Each aXInstanceColumnRebar As XInstanceColumnRebar In m_DbM.mXSymbleColumnRebar.listXInstanceColumnRebar
                ' The current instance is recognised by comparing handles and is skipped.
                If aXInstanceColumnRebar.GetHandle = mCus.handle Then
                    Continue For
                End If

                '检查文字单是否相同
                If aXInstanceColumnRebar.TextPosion.IsEqualTo(TextPosion, 1) = True AndAlso aXInstanceColumnRebar.mName = mName Then
                    ' The removal from listXInstanceColumnRebar is followed at once by Exit For,
                    ' so the loop never continues over a changed collection. The shared list is
                    ' likewise left by the Exit For below the erase.
                    For Each aXInstanceDB As XInstanceColumnRebar In listXInstanceColumnRebar
                        If aXInstanceDB.GetHandle = aXInstanceColumnRebar.GetHandle Then
                            listXInstanceColumnRebar.Remove(aXInstanceDB)
                            Exit For
                        End If
                    Next
                    m_DbM.mXSymbleColumnRebar.listXInstanceColumnRebar.Remove(aXInstanceColumnRebar)
                    ' True also erases the duplicate's host entity, not only its texts and rebars.
                    aXInstanceColumnRebar.EraseAll(True)

                    isRecheck = True
                    Exit For
                End If

                'check 不同文字 重叠
                Dim aminPt As MxDrawPoint = aXInstanceColumnRebar.GetMinPt()
                ' Example: others have minima (0,0) and (500,0), this one (0,0). The first pass
                ' moves the candidate to (500,0) with maxX=1, the second to (1000,0) with maxX=2,
                ' and the third finds nothing.
                If aminPt.IsEqualTo(minPt, 1) = True Then
                    maxX += 1
                    minPt.x += 500
                    isRecheck = True
                    Exit For
                End If
            Next
        End While

        ' With no overlap the outline stays where it is and nothing is rewritten.
        If maxX = 0 Then Exit Sub
        Dim toPoint As MxDrawPoint = New MxDrawPoint
        ' Continuing the example, toPoint.x = 2*500 + 1000 = 2000, and the move starts from the
        ' shifted corner (1000,0). The outline therefore shifts by maxX*500 = 1000 and its minimum
        ' lands at (1000,0). Only the outline and the display are updated here; dependent entities
        ' are not redrawn.
        toPoint.x = maxX * 500 + minPt.x
        toPoint.y = minPt.y
        eageLine.Move(minPt, toPoint)
        SetEageLine(eageLine)
        mCadObj.UpdateDisplay()
    End Sub


    '钢筋信息
    '纵筋信息
    Public Sub SetListLongitudinalRebar(ByVal listLongitudinalRebar As List(Of LongitudinalRebar))
        ' Rewrites the whole longitudinal list under L: keys indexed from 0, with the count
        ' written first. Handle keys (L:Handle:i) are not touched. DrawAll, EraseRebar and
        ' AddLongitudinalRebar write those, and handle i is expected to belong to record i.
        mCus.BeginSetValue()
        mCus.SetLong("L:mZjCount", listLongitudinalRebar.Count)
        For i As Integer = 0 To listLongitudinalRebar.Count - 1
            Dim pL As LongitudinalRebar = listLongitudinalRebar(i)
            mCus.SetLong("L:ZjId" + CStr(i), pL.id)
            mCus.SetString("L:ZjInfo" + CStr(i), pL.info)
            mCus.SetString("L:linexh" + CStr(i), pL.linexh)
            mCus.SetDouble("L:dfb" + CStr(i), pL.dfb)
            mCus.SetString("L:linexh1" + CStr(i), pL.linexh1)
            mCus.SetDouble("L:dfb1" + CStr(i), pL.dfb1)
            mCus.SetLong("L:isjj" + CStr(i), pL.isjj)
            mCus.SetLong("L:Edit:isSelect" + CStr(i), pL.isEdit)
            mCus.SetDouble("L:Edit:ratio" + CStr(i), pL.ratio)
        Next
        mCus.EntSetValue()
    End Sub

    ''' <summary>
    ''' Reads L:mZjCount records back in index order. A count of 0 gives an empty list.
    ''' </summary>
    Public Function GetListLongitudinalRebar() As List(Of LongitudinalRebar)
        Dim listLongitudinalRebar As New List(Of LongitudinalRebar)
        Dim zjCount As Integer = mCus.GetLong("L:mZjCount")
        For i As Integer = 0 To zjCount - 1
            Dim pL As New LongitudinalRebar
            pL.id = mCus.GetLong("L:ZjId" + CStr(i))
            pL.info = mCus.GetString("L:ZjInfo" + CStr(i))
            pL.linexh = mCus.GetString("L:linexh" + CStr(i))
            pL.dfb = mCus.GetDouble("L:dfb" + CStr(i))
            pL.linexh1 = mCus.GetString("L:linexh1" + CStr(i))
            pL.dfb1 = mCus.GetDouble("L:dfb1" + CStr(i))
            pL.isjj = mCus.GetLong("L:isjj" + CStr(i))
            pL.isEdit = mCus.GetLong("L:Edit:isSelect" + CStr(i))
            pL.ratio = mCus.GetDouble("L:Edit:ratio" + CStr(i))
            listLongitudinalRebar.Add(pL)
        Next
        Return listLongitudinalRebar
    End Function

    ''' <summary>
    ''' Appends at index GetZjCount() and stores the drawn entity's handle at the same index. With 3
    ''' records stored, keys with suffix 3 are written and the count becomes 4.
    ''' </summary>
    Public Sub AddLongitudinalRebar(ByVal pL As LongitudinalRebar, ByVal addHandle As String)
        mCus.BeginSetValue()
        Dim zjCount As Integer = GetZjCount()
        mCus.SetLong("L:mZjCount", zjCount + 1)
        mCus.SetLong("L:ZjId" + CStr(zjCount), pL.id)
        mCus.SetString("L:ZjInfo" + CStr(zjCount), pL.info)
        mCus.SetString("L:linexh" + CStr(zjCount), pL.linexh)
        mCus.SetDouble("L:dfb" + CStr(zjCount), pL.dfb)
        mCus.SetString("L:linexh1" + CStr(zjCount), pL.linexh1)
        mCus.SetDouble("L:dfb1" + CStr(zjCount), pL.dfb1)
        mCus.SetLong("L:isjj" + CStr(zjCount), pL.isjj)
        mCus.SetLong("L:Edit:isSelect" + CStr(zjCount), pL.isEdit)
        mCus.SetDouble("L:Edit:ratio" + CStr(zjCount), pL.ratio)
        mCus.SetString("L:Handle:" + CStr(zjCount), addHandle)
        mCus.EntSetValue()
    End Sub

    '箍筋信息
    Public Sub SetListHoopingRebar(ByVal listHoopingRebar As List(Of HoopingRebar))
        ' Hoop counterpart of SetListLongitudinalRebar: the count and per-index fields go under H:
        ' keys, and hoop handles are written elsewhere. The local pH shadows the field.
        mCus.BeginSetValue()
        mCus.SetLong("H:mGjCount", listHoopingRebar.Count)
        For i As Integer = 0 To listHoopingRebar.Count - 1
            Dim pH As HoopingRebar = listHoopingRebar(i)
            mCus.SetString("H:cjxy" + CStr(i), pH.cjxy)
            mCus.SetString("H:GjInfo" + CStr(i), pH.info)
            mCus.SetLong("H:ishxg" + CStr(i), pH.ishxg)
            mCus.SetLong("H:Edit:isSelect" + CStr(i), pH.isEdit)
        Next
        mCus.EntSetValue()
    End Sub

    ''' <summary>
    ''' Reads H:mGjCount hoop records in index order.
    ''' </summary>
    Public Function GetListHoopingRebar() As List(Of HoopingRebar)
        Dim listHoopingRebar As New List(Of HoopingRebar)
        Dim gjCount As Integer = mCus.GetLong("H:mGjCount")
        For i As Integer = 0 To gjCount - 1
            Dim pH As New HoopingRebar
            pH.cjxy = mCus.GetString("H:cjxy" + CStr(i))
            pH.info = mCus.GetString("H:GjInfo" + CStr(i))
            pH.ishxg = mCus.GetLong("H:ishxg" + CStr(i))
            pH.isEdit = mCus.GetLong("H:Edit:isSelect" + CStr(i))
            listHoopingRebar.Add(pH)
        Next
        Return listHoopingRebar
    End Function

    ''' <summary>
    ''' Appends a hoop at index GetGjCount() and stores addHandle under H:Handle: at that index.
    ''' Here pH is the parameter, not the field.
    ''' </summary>
    Public Sub AddHoopingRebar(ByVal pH As HoopingRebar, ByVal addHandle As String)
        mCus.BeginSetValue()
        Dim gjCount As Integer = GetGjCount()
        mCus.SetLong("H:mGjCount", gjCount + 1)
        mCus.SetString("H:cjxy" + CStr(gjCount), pH.cjxy)
        mCus.SetString("H:GjInfo" + CStr(gjCount), pH.info)
        mCus.SetLong("H:ishxg" + CStr(gjCount), pH.ishxg)
        mCus.SetLong("H:Edit:isSelect" + CStr(gjCount), pH.isEdit)
        mCus.SetString("H:Handle:" + CStr(gjCount), addHandle)
        mCus.EntSetValue()
    End Sub

    ''' <summary>
    ''' Classifies the outline through CxGeometryUtil and rebuilds mFullName as mName plus a size
    ''' suffix. A rectangle of width 400.4 and length 600 gives "(400x600)" through CInt rounding. A
    ''' circle of radius 300 gives "(D300)", since the suffix prints the Radius value. CxSpecial
    ''' yields plain mName, and any other geometry leaves mFullName as it was.
    ''' </summary>
    Public Sub RefreshFullName()
        Dim eageLine As MxDrawPolyline = GetEageLine()
        Dim geo As CxGeometry = CxGeometryUtil.CreateGeomety(eageLine)
        If TypeOf geo Is CxRect Then
            Dim rect As CxRect = CType(geo, CxRect)
            Dim oneName As String = "(" + CStr(CInt(rect.Width)) + "x" + CStr(CInt(rect.Length)) + ")"
            pB = CInt(rect.Width)
            pH = CInt(rect.Length)
            mFullName = mName + oneName
        ElseIf TypeOf geo Is CxCircle Then
            Dim circle As CxCircle = CType(geo, CxCircle)
            Dim oneName As String = "(D" + CStr(CInt(circle.Radius)) + ")"
            pR = CInt(circle.Radius)
            mFullName = mName + oneName
        ElseIf TypeOf geo Is CxSpecial Then
            Dim special As CxSpecial = CType(geo, CxSpecial)
            mFullName = mName
        End If
    End Sub

    ''' <summary>
    ''' mBhcCount is written by DrawAll and EraseRebar from the number of Bhc entities drawn.
    ''' </summary>
    Public Function GetBhcCount() As Integer
        Return mCus.GetLong("mBhcCount")
    End Function

    Public Function GetZjCount() As Integer
        Return mCus.GetLong("L:mZjCount")
    End Function

    Public Function GetGjCount() As Integer
        Return mCus.GetLong("H:mGjCount")
    End Function

    '获取traver扫描到的自定义实体
    Public Function GetCusByType(ByVal xType As String) As MxDrawCustomEntity
        ' xType is a key on mCus that holds a handle string, resolved through
        ' mCadObj.HandleToObject. A missing key, an empty string or an unresolved handle returns
        ' Nothing, so callers must allow for an entity that has been deleted.
        Dim str As String = mCus.GetString(xType)
        If str Is Nothing Or str = "" Then Return Nothing
        Dim obj As Object = mCadObj.HandleToObject(str)
        If obj Is Nothing Then Return Nothing
        Dim cus As MxDrawCustomEntity = obj
        Return cus
    End Function
    '获取由文字单 引出的自定义实体
    Public Function GetListBhcCus() As List(Of MxDrawCustomEntity)
        ' Resolves BhcHandle:0 to count-1 and skips handles that no longer resolve. The result can
        ' then be shorter than mBhcCount, and list positions stop matching stored indices.
        Dim listCus As New List(Of MxDrawCustomEntity)
        Dim bhcCount As Integer = GetBhcCount()
        If bhcCount > 0 Then
            For i As Integer = 0 To bhcCount - 1
                Dim cus As MxDrawCustomEntity = GetCusByType("BhcHandle:" + CStr(i))
                If cus Is Nothing Then Continue For
                listCus.Add(cus)
            Next
        End If
        Return listCus
    End Function
    '获取由文字单 引出的自定义实体
    Public Function GetListZjCus() As List(Of MxDrawCustomEntity)
        ' Same pattern over L:Handle: keys up to L:mZjCount.
        Dim listCus As New List(Of MxDrawCustomEntity)
        Dim zjCount As Integer = GetZjCount()
        If zjCount > 0 Then
            For i As Integer = 0 To zjCount - 1
                Dim cus As MxDrawCustomEntity = GetCusByType("L:Handle:" + CStr(i))
                If cus Is Nothing Then Continue For
                listCus.Add(cus)
            Next
        End If
        Return listCus
    End Function
    '获取由文字单 引出的自定义实体
    Public Function GetListGjCus() As List(Of MxDrawCustomEntity)
        ' Same pattern over H:Handle: keys up to H:mGjCount.
        Dim listCus As New List(Of MxDrawCustomEntity)
        Dim gjCount As Integer = GetGjCount()
        If gjCount > 0 Then
            For i As Integer = 0 To gjCount - 1
                Dim cus As MxDrawCustomEntity = GetCusByType("H:Handle:" + CStr(i))
                If cus Is Nothing Then Continue For
                listCus.Add(cus)
            Next
        End If
        Return listCus
    End Function
    '获取由文字单 引出的自定义实体
    Public Function GetListCus() As List(Of MxDrawCustomEntity)
        Dim listCus As New List(Of MxDrawCustomEntity)
        ' mCus must stay first: EraseAll(False) starts at index 1, which keeps the host entity
        ' while erasing the texts and the Bhc, longitudinal and hoop entities that follow.
        listCus.Add(mCus)
        '---文字
        Dim srcus1 As MxDrawCustomEntity = GetCusByType("mZjTextCus")
        If Not srcus1 Is Nothing Then listCus.Add(srcus1)
        Dim srcus2 As MxDrawCustomEntity = GetCusByType("mFloorIdTextCus")
        If Not srcus2 Is Nothing Then listCus.Add(srcus2)
        Dim srcus3 As MxDrawCustomEntity = GetCusByType("mFullNameTextCus")
        If Not srcus3 Is Nothing Then listCus.Add(srcus3)
        Dim srcus4 As MxDrawCustomEntity = GetCusByType("mBhcTextCus")
        If Not srcus4 Is Nothing Then listCus.Add(srcus4)
        Dim srcus5 As MxDrawCustomEntity = GetCusByType("mEncryptionAreaTextCus")
        If Not srcus5 Is Nothing Then listCus.Add(srcus5)
        '---钢筋
        listCus.AddRange(GetListBhcCus())
        listCus.AddRange(GetListZjCus())
        listCus.AddRange(GetListGjCus())
        Return listCus
    End Function

    '移动自己
    Public Sub MoveMe(ByVal basePt As MxDrawPoint, ByVal toPoint As MxDrawPoint)
        ' Moves only the stored outline. The dependents are then erased (keeping mCus) and redrawn
        ' from the moved outline, which also rewrites every stored handle.
        Dim eageLine As MxDrawPolyline = GetEageLine()
        eageLine.Move(basePt, toPoint)
        SetEageLine(eageLine)
        EraseAll(False)
        DrawAll()
    End Sub

    ''' <summary>
    ''' Scales about the bounding-box minimum, then moves the new box centre back onto the old one,
    ''' so the net effect is a scale about the centre. For box (0,0)-(800,600) and ratio 2, the old
    ''' centre is (400,300). The scaled box (0,0)-(1600,1200) has centre (800,600), and the move by
    ''' (-400,-300) gives (-400,-300)-(1200,900).
    ''' </summary>
    Public Sub ZoomMe(ByVal zoomRatio As Double)
        Dim eageLine As MxDrawPolyline = GetEageLine()
        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        eageLine.GetBoundingBox(minPt, maxPt)
        Dim this_center_pt As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
        eageLine.ScaleEntity(minPt, zoomRatio)
        eageLine.GetBoundingBox(minPt, maxPt)
        Dim now_center_pt As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
        eageLine.Move(now_center_pt, this_center_pt)
        ' The old name is kept so floor symbols can still be found under it. RefreshFullName also
        ' refreshes pB, pH and pR, which are used below.
        Dim fullName As String = mFullName
        SetEageLine(eageLine)
        RefreshFullName()



        ' Dependents are erased before DrawAll because DrawAll creates new entities and does not
        ' remove the old ones.
        EraseAll(False)

        DrawAll()

        '处理分模型的图元
        Dim listFloorId As List(Of Integer) = GetListFloorId()
        For Each pFloorId As Integer In listFloorId
            Dim listHasInstance As List(Of XSymble) = m_DbM.MxDraw.GetXSymbleOfType("XSymbleColunmRebar", pFloorId)
            For Each hasInstance As XSymble In listHasInstance
                If hasInstance.FullName = fullName Then
                    If TypeOf hasInstance Is XSymbleColunmRect Then
                        Dim oneInstance As XSymbleColunmRect = CType(hasInstance, XSymbleColunmRect)
                        oneInstance.B = pB
                        oneInstance.H = pH
                    ElseIf TypeOf hasInstance Is XSymbleColunmCircle Then
                        Dim oneInstance As XSymbleColunmCircle = CType(hasInstance, XSymbleColunmCircle)
                        oneInstance.R = pR
                    ElseIf TypeOf hasInstance Is XSymbleColunmSpecial Then
                        Dim oneInstance As XSymbleColunmSpecial = CType(hasInstance, XSymbleColunmSpecial)
                        oneInstance.SetHatchProfile(eageLine)
                    End If
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Drops every longitudinal and hoop record whose handle is in listCusHandle, pairing record i
    ''' with the handle stored at index i. It then erases all drawn Bhc, longitudinal and hoop
    ''' entities, stores the filtered lists and redraws from them, writing fresh handles in draw
    ''' order. Handle i matches record i only when every record got an entity; DrawRebarLine skips
    ''' records whose edge index exceeds the edge count.
    ''' </summary>
    Public Sub EraseRebar(ByVal listCusHandle As List(Of String))
        '----------纵筋 --------------
        Dim listLongRebar As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        Dim listRebar As New List(Of LongitudinalRebar)
        For i As Integer = 0 To listLongRebar.Count - 1
            Dim rebarHandle As String = mCus.GetString("L:Handle:" + CStr(i))
            If listCusHandle.Contains(rebarHandle) Then
                Continue For
            Else
                listRebar.Add(listLongRebar(i))
            End If

        Next
        '----------纵筋 --------------

        '----------箍筋 --------------
        Dim listHooping As List(Of HoopingRebar) = GetListHoopingRebar()
        Dim listGJ As New List(Of HoopingRebar)
        For i As Integer = 0 To listHooping.Count - 1
            Dim rebarHandle As String = mCus.GetString("H:Handle:" + CStr(i))
            If listCusHandle.Contains(rebarHandle) Then
                Continue For
            Else
                listGJ.Add(listHooping(i))
            End If

        Next
        '----------箍筋 --------------

        Dim listCus As New List(Of MxDrawCustomEntity)
        ' This collection must happen before the lists are rewritten, because GetListZjCus and
        ' GetListGjCus resolve handles up to the old counts.
        listCus.AddRange(GetListBhcCus())
        listCus.AddRange(GetListZjCus())
        listCus.AddRange(GetListGjCus())
        For Each aCus As MxDrawCustomEntity In listCus
            aCus.Erase()
        Next
        SetListLongitudinalRebar(listRebar)
        ' Hoops that still name a removed rebar id lose that vertex, because DrawGj leaves out ids
        ' it cannot find.
        SetListHoopingRebar(listGJ)
        Dim listBhcCus As New List(Of MxDrawCustomEntity)
        Dim listZjCus As New List(Of MxDrawCustomEntity)
        Dim listGjCus As New List(Of MxDrawCustomEntity)
        DrawBhcAndRebar(listBhcCus, listZjCus, listGjCus)
        ' One value block stores the new Bhc count and the handles of the entities just drawn.
        ' Handle keys beyond the new counts remain but are no longer read.
        mCus.BeginSetValue()
        mCus.SetLong("mBhcCount", listBhcCus.Count)
        For i As Integer = 0 To listBhcCus.Count - 1
            mCus.SetString("BhcHandle:" + CStr(i), listBhcCus(i).handle)
        Next
        For i As Integer = 0 To listZjCus.Count - 1
            mCus.SetString("L:Handle:" + CStr(i), listZjCus(i).handle)
        Next
        For i As Integer = 0 To listGjCus.Count - 1
            mCus.SetString("H:Handle:" + CStr(i), listGjCus(i).handle)
        Next
        mCus.EntSetValue()
    End Sub


    ''' <summary>
    ''' True erases mCus as well. False skips index 0 of GetListCus, which is mCus, so the instance
    ''' survives for a redraw.
    ''' </summary>
    Public Sub EraseAll(ByVal isTrueErase As Boolean)
        Dim listCus As List(Of MxDrawCustomEntity) = GetListCus()
        If isTrueErase Then
            For i As Integer = 0 To listCus.Count - 1
                Dim onecus As MxDrawCustomEntity = listCus(i)
                onecus.Erase()
            Next
        Else
            For i As Integer = 1 To listCus.Count - 1
                Dim onecus As MxDrawCustomEntity = listCus(i)
                onecus.Erase()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls AssertWriteEnabled on the host and on every dependent whose handle still resolves.
    ''' </summary>
    Public Sub AssertAll()
        Dim listCus As List(Of MxDrawCustomEntity) = GetListCus()
        For Each onecus As MxDrawCustomEntity In listCus
            onecus.AssertWriteEnabled()
        Next
    End Sub

    Public Sub AssertType(ByVal xType As String)
        Dim cus As MxDrawCustomEntity = GetCusByType(xType)
        If cus IsNot Nothing Then cus.AssertWriteEnabled()
    End Sub

    ''' <summary>
    ''' Creates the five text entities and the Bhc and rebar entities, then stores all their handles
    ''' on mCus in one value block. Nothing is erased first; without a prior EraseAll(False), as in
    ''' MoveMe and ZoomMe, the old dependents stay in the drawing with no key pointing at them.
    ''' </summary>
    Public Sub DrawAll()
        '------创建文字------
        Dim srcus1 As MxDrawCustomEntity = DrawText("mZjTextCus", "Text")
        Dim srcus2 As MxDrawCustomEntity = DrawText("mFloorIdTextCus", "Text")
        Dim srcus3 As MxDrawCustomEntity = DrawText("mFullNameTextCus", "Text")
        Dim srcus4 As MxDrawCustomEntity = DrawText("mBhcTextCus", "Text")
        Dim srcus5 As MxDrawCustomEntity = DrawText("mEncryptionAreaTextCus", "Text")
        '------创建钢筋--------
        Dim listBhcCus As New List(Of MxDrawCustomEntity)
        Dim listZjCus As New List(Of MxDrawCustomEntity)
        Dim listGjCus As New List(Of MxDrawCustomEntity)
        DrawBhcAndRebar(listBhcCus, listZjCus, listGjCus)

        ' All handles are written after drawing, because an entity's handle is read only once it
        ' has been created.
        mCus.BeginSetValue()
        mCus.SetString("mZjTextCus", srcus1.handle)
        mCus.SetString("mFloorIdTextCus", srcus2.handle)
        mCus.SetString("mFullNameTextCus", srcus3.handle)
        mCus.SetString("mBhcTextCus", srcus4.handle)
        mCus.SetString("mEncryptionAreaTextCus", srcus5.handle)
        mCus.SetLong("mBhcCount", listBhcCus.Count)
        For i As Integer = 0 To listBhcCus.Count - 1
            mCus.SetString("BhcHandle:" + CStr(i), listBhcCus(i).handle)
        Next
        For i As Integer = 0 To listZjCus.Count - 1
            mCus.SetString("L:Handle:" + CStr(i), listZjCus(i).handle)
        Next
        For i As Integer = 0 To listGjCus.Count - 1
            mCus.SetString("H:Handle:" + CStr(i), listGjCus(i).handle)
        Next
        mCus.EntSetValue()
    End Sub

    ''' <summary>
    ''' Each dependent gets X:Type, the mCus key it is filed under, and X:Handle, the host's handle.
    ''' pType only chooses the draw-order class passed to SetEntityDrawOrder.
    ''' </summary>
    Public Function DrawText(ByVal xType As String, ByVal pType As String) As MxDrawCustomEntity
        Dim srCus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
        srCus.BeginSetValue()
        srCus.SetString("X:Type", xType)
        srCus.SetString("X:Handle", GetHandle)
        srCus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
        XComponentParam.SetEntityDrawOrder(mCadObj, srCus.ObjectID, pType)
        srCus.EntSetValue()
        Return srCus
    End Function

    ''' <summary>
    ''' Builds everything from the inset outline. A circle becomes one Bhc entity with IsLine=0,
    ''' followed by DrawRebarCircle. Otherwise GetListBhcLine splits the outline into ordered lines,
    ''' each drawn as a Bhc entity with IsLine=1 and LineIndex i, followed by DrawRebarLine. New
    ''' entities are appended to the three ByRef lists so the caller can record their handles.
    ''' </summary>
    Public Sub DrawBhcAndRebar(ByRef listBhcCus As List(Of MxDrawCustomEntity), ByRef listZjCus As List(Of MxDrawCustomEntity), ByRef listGjCus As List(Of MxDrawCustomEntity))

        Dim bhcPolyline As MxDrawPolyline = GetBhcPolyline()
        If PolylineUtil.IsCircle(bhcPolyline) Then
            Dim bhcCircle As MxDrawCircle = PolylineUtil.ToCircle(bhcPolyline)
            Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
            cus.BeginSetValue()
            cus.SetString("X:Type", "BhcHandle:")
            cus.SetString("X:Handle", GetHandle)
            cus.SetLong("IsLine", 0)
            ' IsLine and LineIndex let the DrawZj overload for Bhc entities know whether to place
            ' a rebar on a circle or along a line.
            cus.SetLong("LineIndex", 0)
            cus.SetPoint("CirclePoint", bhcCircle.Center)
            cus.SetDouble("CircleRadius", bhcCircle.Radius)
            cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
            XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "BHC")
            cus.EntSetValue()
            listBhcCus.Add(cus)

            '创建钢筋圆
            DrawRebarCircle(bhcCircle, listZjCus, listGjCus)

        Else
            Dim listBhcLine As List(Of MxDrawLine) = GetListBhcLine(bhcPolyline)
            For i As Integer = 0 To listBhcLine.Count - 1
                Dim pl As MxDrawLine = listBhcLine(i)
                Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
                cus.BeginSetValue()
                cus.SetString("X:Type", "BhcHandle:")
                cus.SetString("X:Handle", GetHandle)
                cus.SetLong("IsLine", 1)
                ' LineIndex is the 0-based position in the sorted edge list. Rebars refer to an
                ' edge as linexh = LineIndex + 1, and DrawRebarLine maps that back with -1.
                cus.SetLong("LineIndex", i)
                cus.SetPoint("LineStart", pl.StartPoint)
                cus.SetPoint("LineEnd", pl.EndPoint)
                cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
                XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "BHC")
                cus.EntSetValue()
                listBhcCus.Add(cus)
            Next

            '创建钢筋线
            DrawRebarLine(listBhcLine, listZjCus, listGjCus)
        End If
    End Sub

    '绘制圆形钢筋
    Public Sub DrawRebarCircle(ByVal circleBhc As MxDrawCircle, ByRef listZjCus As List(Of MxDrawCustomEntity), ByRef listGjCus As List(Of MxDrawCustomEntity))
        ' Places each longitudinal rebar on the inset circle at dfb*360 degrees, measured by
        ' rotating a ray that starts along +x. For example, dfb 0.25 rotates the ray by 90
        ' degrees. The point is where the rotated ray meets the circle, optionally pulled inward
        ' by ratio. Hoops are then built from the collected points.
        Dim cCenter As MxDrawPoint = circleBhc.Center
        Dim cRadius As Double = circleBhc.Radius
        Dim startPt As New MxDrawPoint
        ' The ray ends 1 past the radius so it reaches beyond the circle and IntersectWith can
        ' find the crossing.
        startPt.x = cCenter.x + cRadius + 1
        startPt.y = cCenter.y
        Dim aLine As MxDrawLine = GraphicConstruct.ConstructLine(cCenter, startPt)
        Dim listRebar As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        Dim listZjData As New List(Of ZjData)
        For i As Integer = 0 To listRebar.Count - 1
            Dim oneRebar As LongitudinalRebar = listRebar(i)
            Dim oneangle As Double = MxMath.GeometryMath.AngleToRadian(oneRebar.dfb * 360)
            aLine = GraphicConstruct.ConstructLine(cCenter, startPt)
            aLine.Rotate(cCenter, oneangle)
            Dim pCircleLine As MxDrawPoint = New MxDrawPoint
            Dim aPoints As MxDrawPoints = aLine.IntersectWith(circleBhc)
            If Not aPoints Is Nothing Then
                If aPoints.Count = 1 Then
                    ' The distance handed to GetExtendPoint is cRadius*ratio, for example 150 for
                    ' radius 200 and ratio 0.75. This matches the distance-over-radius ratio that
                    ' the circle branch of DrawZj stores. If the crossing count is not 1,
                    ' pCircleLine stays a freshly constructed point, and the entity is still drawn
                    ' with it.
                    If Not oneRebar.ratio = 1 Then '设置比例调整起点在圆里
                        Dim radiusExten As Double = cRadius * oneRebar.ratio
                        Dim pExtendPoint As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(aPoints(0), cCenter, -radiusExten)
                        aPoints(0).x = pExtendPoint.x
                        aPoints(0).y = pExtendPoint.y
                    End If
                    pCircleLine = aPoints(0)
                End If
            End If
            '绘制钢筋
            Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
            cus.BeginSetValue()
            cus.SetString("X:Type", "L:Handle:")
            cus.SetString("X:Handle", GetHandle)
            cus.SetLong("L:ZjId", oneRebar.id)
            cus.SetString("L:ZjInfo", oneRebar.info)
            cus.SetString("L:linexh", oneRebar.linexh)
            cus.SetDouble("L:dfb", oneRebar.dfb)
            cus.SetString("L:linexh1", oneRebar.linexh1)
            cus.SetDouble("L:dfb1", oneRebar.dfb1)
            cus.SetLong("L:isjj", oneRebar.isjj)
            cus.SetLong("L:Edit:isSelect", oneRebar.isEdit)
            cus.SetDouble("L:Edit:ratio", oneRebar.ratio)
            cus.SetPoint("CircleIntersec", pCircleLine)
            cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
            XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "RebarRad")
            cus.EntSetValue()
            listZjCus.Add(cus)

            ' Pairs each rebar id with its drawn point so DrawGj can look up hoop vertices by id.
            Dim zjData As New ZjData(oneRebar.id, pCircleLine)
            listZjData.Add(zjData)
        Next

        '创建钢筋
        Dim listHoopingRebar As List(Of HoopingRebar) = GetListHoopingRebar()
        For i As Integer = 0 To listHoopingRebar.Count - 1
            Dim haHoopingRebar As HoopingRebar = listHoopingRebar(i)
            Dim haPolygon As MxDrawCustomEntity = DrawGj(haHoopingRebar, listZjData, False, False)
            listGjCus.Add(haPolygon)
        Next
    End Sub

    '绘制直线钢筋
    Public Sub DrawRebarLine(ByVal listLine As List(Of MxDrawLine), ByRef listZjCus As List(Of MxDrawCustomEntity), ByRef listGjCus As List(Of MxDrawCustomEntity))
        ' linexh is a 1-based index into listLine. With linexh1 empty, the point lies on that edge
        ' at proportion dfb of its length; a 1000-long edge with dfb 0.3 hands 300 to
        ' GetExtendPoint. Records whose index exceeds listLine.Count are skipped without an
        ' entity, so listZjCus and listZjData can be shorter than the record list. CInt throws on
        ' a non-numeric linexh.
        Dim listRebar As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        Dim listZjData As New List(Of ZjData)
        For i As Integer = 0 To listRebar.Count - 1
            Dim oneRebar As LongitudinalRebar = listRebar(i)
            Dim pRebar As New MxDrawPoint
            If oneRebar.linexh1 = "" Then
                If CInt(oneRebar.linexh) > listLine.Count Then
                    Continue For
                End If
                Dim oneBhcLine As MxDrawLine = listLine(CInt(oneRebar.linexh) - 1)
                Dim oneBhcLen As Double = MxMath.GeometryMath.CalcDistance(oneBhcLine.StartPoint, oneBhcLine.EndPoint, False)
                Dim extendLen As Double = oneBhcLen * oneRebar.dfb
                pRebar = MxMath.GeometryMath.GetExtendPoint(oneBhcLine.EndPoint, oneBhcLine.StartPoint, -extendLen)
            Else
                If CInt(oneRebar.linexh) > listLine.Count Then
                    Continue For
                End If
                If CInt(oneRebar.linexh1) > listLine.Count Then
                    Continue For
                End If
                Dim oneBhcLine As MxDrawLine = listLine(CInt(oneRebar.linexh) - 1)
                Dim oneBhcLine1 As MxDrawLine = listLine(CInt(oneRebar.linexh1) - 1)
                Dim oneBhcLen As Double = MxMath.GeometryMath.CalcDistance(oneBhcLine.StartPoint, oneBhcLine.EndPoint, False)
                Dim oneBhcLen1 As Double = MxMath.GeometryMath.CalcDistance(oneBhcLine1.StartPoint, oneBhcLine1.EndPoint, False)
                Dim extendLen As Double = oneBhcLen * oneRebar.dfb
                Dim extendLen1 As Double = oneBhcLen1 * oneRebar.dfb1
                Dim pRebarx As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(oneBhcLine.EndPoint, oneBhcLine.StartPoint, -extendLen)
                Dim pRebary As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(oneBhcLine1.EndPoint, oneBhcLine1.StartPoint, -extendLen1)
                ' x comes from edge linexh and y from edge linexh1, matching how DrawZj records a
                ' picked point: an x proportion on a non-vertical edge and a y proportion on a
                ' vertical edge.
                pRebar.x = pRebarx.x
                pRebar.y = pRebary.y
            End If

            '绘制钢筋
            Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
            cus.BeginSetValue()
            cus.SetString("X:Type", "L:Handle:")
            cus.SetString("X:Handle", GetHandle)
            cus.SetLong("L:ZjId", oneRebar.id)
            cus.SetString("L:ZjInfo", oneRebar.info)
            cus.SetString("L:linexh", oneRebar.linexh)
            cus.SetDouble("L:dfb", oneRebar.dfb)
            cus.SetString("L:linexh1", oneRebar.linexh1)
            cus.SetDouble("L:dfb1", oneRebar.dfb1)
            cus.SetLong("L:isjj", oneRebar.isjj)
            cus.SetLong("L:Edit:isSelect", oneRebar.isEdit)
            cus.SetDouble("L:Edit:ratio", oneRebar.ratio)
            cus.SetPoint("CircleIntersec", pRebar)
            cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
            XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "RebarRad")
            cus.EntSetValue()
            listZjCus.Add(cus)

            Dim zjData As New ZjData(oneRebar.id, pRebar)
            listZjData.Add(zjData)
        Next

        '创建钢筋
        Dim listHoopingRebar As List(Of HoopingRebar) = GetListHoopingRebar()
        For i As Integer = 0 To listHoopingRebar.Count - 1
            Dim haHoopingRebar As HoopingRebar = listHoopingRebar(i)
            Dim haPolygon As MxDrawCustomEntity = DrawGj(haHoopingRebar, listZjData, False, False)
            listGjCus.Add(haPolygon)
        Next
    End Sub

    ''' <summary>
    ''' Plain pair of rebar id and point. It is filled while drawing or by GetListZjData, and DrawGj
    ''' matches hoop vertex ids against zjId.
    ''' </summary>
    Public Class ZjData
        Public zjId As Integer
        Public zjPoint As MxDrawPoint
        Public Sub New(ByVal pZjId As Integer, ByVal pZjPoint As MxDrawPoint)
            zjId = pZjId
            zjPoint = pZjPoint
        End Sub
    End Class

    ''' <summary>
    ''' cjxy is a comma-separated list of rebar ids. Empty entries are skipped, the sign is dropped
    ''' with Math.Abs, and ids with no ZjData are left out, so "1,-3,,7" with only ids 1 and 3 drawn
    ''' gives two points. A non-numeric entry makes CInt throw. A single point gives the circle form
    ''' below; otherwise the shape comes from the arc branch or from ChangeGjShape.
    ''' </summary>
    Public Function DrawGj(ByVal pH As HoopingRebar, ByVal listZjData As List(Of ZjData), ByVal isArc As Boolean, ByVal isAdd As Boolean) As MxDrawCustomEntity
        Dim centerPt As MxDrawPoint = GetCenterPt()
        Dim vertyIds As String() = pH.cjxy.Split(","c)
        Dim listPoint As New List(Of MxDrawPoint)
        For Each vertyId As String In vertyIds
            If vertyId = "" Then Continue For
            Dim positiveId As Integer = Math.Abs(CInt(vertyId))
            For Each onezjData As ZjData In listZjData
                If onezjData.zjId = positiveId Then
                    listPoint.Add(onezjData.zjPoint)
                    Exit For
                End If
            Next
        Next

        Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
        '处理点数量为1的特殊箍
        If listPoint.Count = 1 Then
            Dim radius As Double = MxMath.GeometryMath.CalcDistance(centerPt, listPoint(0), False) + 10
            Dim gjcircle As MxDrawCircle = GraphicConstruct.ConstructCircle(centerPt, radius)
            Dim expandPtUp As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(centerPt, MxMath.GeometryMath.AngleToRadian(2), radius)
            Dim expandPtDown As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(centerPt, MxMath.GeometryMath.AngleToRadian(358), radius)
            Dim upLeftPt As MxDrawPoint = New MxDrawPoint
            Dim upRightPt As MxDrawPoint = New MxDrawPoint
            Dim downLeftPt As MxDrawPoint = New MxDrawPoint
            Dim downRightPt As MxDrawPoint = New MxDrawPoint
            upLeftPt.x = expandPtUp.x - 20
            upLeftPt.y = expandPtUp.y
            upRightPt.x = expandPtUp.x
            upRightPt.y = expandPtUp.y
            downLeftPt.x = expandPtDown.x - 20
            downLeftPt.y = expandPtDown.y
            downRightPt.x = expandPtDown.x
            downRightPt.y = expandPtDown.y
            Dim Leftline As MxDrawLine = GraphicConstruct.ConstructLine(upLeftPt, upRightPt)
            Dim Rightline As MxDrawLine = GraphicConstruct.ConstructLine(downLeftPt, downRightPt)
            cus.BeginSetValue()
            cus.SetString("X:Type", "H:Handle:")
            cus.SetString("X:Handle", GetHandle)
            cus.SetString("H:cjxy", pH.cjxy)
            cus.SetString("H:GjInfo", pH.info)
            cus.SetLong("H:ishxg", pH.ishxg)
            cus.SetLong("H:Edit:isSelect", pH.isEdit)
            cus.SetPoint("CircleCenter:" + CStr(0), gjcircle.Center)
            cus.SetDouble("CircleRadius:" + CStr(0), gjcircle.Radius)
            cus.SetPoint("LinePoint:StartPt:" + CStr(0), Leftline.StartPoint)
            cus.SetPoint("LinePoint:EndPt:" + CStr(0), Leftline.EndPoint)
            cus.SetDouble("LineBulge:" + CStr(0), 0)
            cus.SetPoint("LinePoint:StartPt:" + CStr(1), Rightline.StartPoint)
            cus.SetPoint("LinePoint:EndPt:" + CStr(1), Rightline.EndPoint)
            cus.SetDouble("LineBulge:" + CStr(1), 0)
            cus.SetLong("IsThreeGj", 1)
            cus.SetLong("PointCount", 2)
            cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
            XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "RebarHoo")
            cus.EntSetValue()
        Else
            Dim listEntity As New List(Of MxDrawEntity)
            ' The arc uses the last three points, so this branch needs at least three. The calls
            ' in this class pass False. If ConstructArc returns Nothing, listEntity stays empty.
            If isArc Then
                Dim aArc As MxDrawArc = GraphicConstruct.ConstructArc(listPoint(listPoint.Count - 3), listPoint(listPoint.Count - 2), listPoint(listPoint.Count - 1))
                If aArc IsNot Nothing Then
                    Dim sPt As MxDrawPoint = aArc.GetStartPoint()
                    Dim ePt As MxDrawPoint = aArc.GetEndPoint()
                    ' At each end, a hook point 10 away is taken at 135 degrees from the direction
                    ' toward the centre (+135 at the start, -135 at the end). sPt, ePt and the
                    ' hook points are captured before the radius grows by 10, so they stay tied to
                    ' the arc's original ends.
                    Dim startToCenterAngle As Double = MxMath.GeometryMath.GetLineAngle(aArc.GetStartPoint(), aArc.Center)
                    Dim startHookAngle As Double = MxMath.GeometryMath.AddAngle(startToCenterAngle, 135)
                    Dim startHookPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(aArc.GetStartPoint(), MxMath.GeometryMath.AngleToRadian(startHookAngle), 10)

                    Dim endToCenterAngle As Double = MxMath.GeometryMath.GetLineAngle(aArc.GetEndPoint(), aArc.Center)
                    Dim endHookAngle As Double = MxMath.GeometryMath.AddAngle(endToCenterAngle, -135)
                    Dim endHookPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(aArc.GetEndPoint(), MxMath.GeometryMath.AngleToRadian(endHookAngle), 10)
                    aArc.Radius = aArc.Radius + 10
                    listEntity.Add(aArc)
                    Dim line1 As Double = MxMath.GeometryMath.GetLineRadian(sPt, startHookPt)
                    Dim line2 As Double = MxMath.GeometryMath.GetLineRadian(sPt, sPt)
                    ' A bend arc of radius 10 sits at each end. The 20-long tails below leave each
                    ' hook point at 90 degrees to the direction back toward the arc end.
                    Dim startBend As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(line1, line2, sPt, 10)

                    '末端
                    Dim line3 As Double = MxMath.GeometryMath.GetLineRadian(ePt, sPt)
                    Dim line4 As Double = MxMath.GeometryMath.GetLineRadian(ePt, endHookPt)
                    Dim endBend As MxDrawArc = MxGraphic.GraphicConstruct.ConstructArc(line3, line4, ePt, 10)

                    listEntity.Add(startBend)
                    listEntity.Add(endBend)
                    Dim startHookBackAngle As Double = MxMath.GeometryMath.GetLineAngle(startHookPt, sPt)
                    Dim startTailAngle As Double = MxMath.GeometryMath.AddAngle(startHookBackAngle, 90)
                    Dim startTailPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(startHookPt, MxMath.GeometryMath.AngleToRadian(startTailAngle), 20)
                    Dim endHookBackAngle As Double = MxMath.GeometryMath.GetLineAngle(endHookPt, ePt)
                    Dim endTailAngle As Double = MxMath.GeometryMath.AddAngle(endHookBackAngle, -90)
                    Dim endTailPt As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(endHookPt, MxMath.GeometryMath.AngleToRadian(endTailAngle), 20)
                    Dim startTail As MxDrawLine = GraphicConstruct.ConstructLine(startTailPt, startHookPt)
                    Dim endTail As MxDrawLine = GraphicConstruct.ConstructLine(endTailPt, endHookPt)
                    listEntity.Add(startTail)
                    listEntity.Add(endTail)
                End If
            Else
                listEntity = ChangeGjShape(listPoint)
            End If
            ' Each arc is stored as start point, end point and a bulge computed from its start and
            ' end angles; each line is stored with bulge 0. Keys are indexed in listEntity order,
            ' and PointCount holds the element count. An empty listEntity leaves the new entity
            ' without values, yet it is still returned and, with isAdd, recorded.
            If listEntity.Count > 0 Then
                cus.BeginSetValue()
                cus.SetString("X:Type", "H:Handle:")
                cus.SetString("X:Handle", GetHandle)
                cus.SetString("H:cjxy", pH.cjxy)
                cus.SetString("H:GjInfo", pH.info)
                cus.SetLong("H:ishxg", pH.ishxg)
                cus.SetLong("H:Edit:isSelect", pH.isEdit)
                For i As Integer = 0 To listEntity.Count - 1
                    Dim oneEntity As MxDrawEntity = listEntity(i)
                    If TypeOf oneEntity Is MxDrawArc Then
                        Dim aArc As MxDrawArc = CType(oneEntity, MxDrawArc)
                        Dim bulge As Double = PolylineUtil.GetBulge(aArc.StartAngle, aArc.EndAngle)
                        cus.SetPoint("LinePoint:StartPt:" + CStr(i), aArc.GetStartPoint())
                        cus.SetPoint("LinePoint:EndPt:" + CStr(i), aArc.GetEndPoint())
                        cus.SetDouble("LineBulge:" + CStr(i), bulge)
                    ElseIf TypeOf oneEntity Is MxDrawLine Then
                        Dim aLine As MxDrawLine = CType(oneEntity, MxDrawLine)
                        cus.SetPoint("LinePoint:StartPt:" + CStr(i), aLine.StartPoint)
                        cus.SetPoint("LinePoint:EndPt:" + CStr(i), aLine.EndPoint)
                        cus.SetDouble("LineBulge:" + CStr(i), 0)
                    End If
                Next
                cus.SetLong("IsThreeGj", 0)
                cus.SetLong("PointCount", listEntity.Count)
                cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
                XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "RebarHoo")
                cus.EntSetValue()
            End If
        End If
        ' isAdd appends the record together with the new entity's handle. The redraw paths pass
        ' False because their records are already stored.
        If isAdd Then AddHoopingRebar(pH, cus.handle)
        Return cus
    End Function

    ''' <summary>
    ''' Rebuilds ZjData from the drawn longitudinal entities (L:ZjId and CircleIntersec) without
    ''' redrawing them. Entities whose handles no longer resolve are skipped.
    ''' </summary>
    Public Function GetListZjData() As List(Of ZjData)
        Dim listCus As List(Of MxDrawCustomEntity) = GetListZjCus()
        Dim listZjData As New List(Of ZjData)
        For Each pcus As MxDrawCustomEntity In listCus
            Dim id As Integer = pcus.GetLong("L:ZjId")
            Dim pt As MxDrawPoint = pcus.GetPoint("CircleIntersec")
            Dim zjData As New ZjData(id, pt)
            listZjData.Add(zjData)
        Next
        Return listZjData
    End Function

    '获取边的中心点 
    Public Function GetCenterPt() As MxDrawPoint
        ' Centre of the outline's bounding box, which can differ from the centroid of an irregular
        ' outline. DrawGj centres single-point hoops here.
        Dim eageLine As MxDrawPolyline = GetEageLine()
        Dim minPt As New MxDrawPoint
        Dim maxPt As New MxDrawPoint
        eageLine.GetBoundingBox(minPt, maxPt)
        Return MxMath.GeometryMath.GetCenterPoint(minPt, maxPt)
    End Function

    '绘制纵筋
    Public Sub DrawZj(ByVal bhcCus As MxDrawCustomEntity, ByVal info As String, ByVal dfb As Double)
        '获取类型
        Dim isLineType As Integer = bhcCus.GetLong("IsLine")
        ' Adds one longitudinal rebar at proportion dfb on a Bhc entity. On a circle the point is
        ' where a ray rotated by dfb*360 degrees meets it. On a line, dfb 0 or 1 snaps to the
        ' start or end and sets isjj=1, and any other value places the point dfb of the way along.
        ' The new record gets id count+1 (5 stored gives id 6) and linexh LineIndex+1. Nothing is
        ' added when IsCanPut rejects the point or the ray does not meet the circle exactly once.
        Dim lineIndex As Integer = bhcCus.GetLong("LineIndex")
        Dim zjCount As Integer = GetZjCount()
        If isLineType = 0 Then
            Dim circleCenter As MxDrawPoint = bhcCus.GetPoint("CirclePoint")
            Dim circleRadius As Double = bhcCus.GetDouble("CircleRadius")
            Dim cplet As MxDrawPoint = New MxDrawPoint
            cplet.x = circleCenter.x + circleRadius + 1
            cplet.y = circleCenter.y
            Dim aLine As MxDrawLine = GraphicConstruct.ConstructLine(circleCenter, cplet)
            Dim oneangle As Double = MxMath.GeometryMath.AngleToRadian(dfb * 360)
            aLine.Rotate(circleCenter, oneangle)

            Dim aPoints As MxDrawPoints = aLine.IntersectWith(bhcCus)
            If Not aPoints Is Nothing Then
                If aPoints.Count = 1 Then
                    Dim onePt As MxDrawPoint = aPoints(0)
                    If Not IsCanPut(onePt) Then Exit Sub
                    Dim oneZjRebar As New LongitudinalRebar
                    oneZjRebar.id = zjCount + 1
                    oneZjRebar.info = info
                    oneZjRebar.linexh = CStr(lineIndex + 1)
                    oneZjRebar.dfb = dfb
                    oneZjRebar.linexh1 = ""
                    oneZjRebar.dfb1 = 0
                    oneZjRebar.isjj = 0
                    oneZjRebar.isEdit = 1
                    oneZjRebar.ratio = 1
                    DrawZj(oneZjRebar, onePt, zjCount)
                End If
            End If
        Else
            Dim startPt As MxDrawPoint = bhcCus.GetPoint("LineStart")
            Dim endPt As MxDrawPoint = bhcCus.GetPoint("LineEnd")
            Dim onePt As New MxDrawPoint
            Dim isJJ As Integer = 0
            ' These are exact Double comparisons, so only exactly 0 or 1 snap to an end.
            If dfb = 0 Then
                onePt = startPt
                isJJ = 1
            ElseIf dfb = 1 Then
                onePt = endPt
                isJJ = 1
            Else
                Dim lineLen As Double = MxMath.GeometryMath.CalcDistance(startPt, endPt, False) * dfb
                onePt = MxMath.GeometryMath.GetExtendPoint(endPt, startPt, -lineLen)
            End If
            If Not IsCanPut(onePt) Then Exit Sub
            Dim oneZjRebar As New LongitudinalRebar
            oneZjRebar.id = zjCount + 1
            oneZjRebar.info = info
            oneZjRebar.linexh = CStr(lineIndex + 1)
            oneZjRebar.dfb = dfb
            oneZjRebar.linexh1 = ""
            oneZjRebar.dfb1 = 0
            oneZjRebar.isjj = isJJ
            oneZjRebar.isEdit = 1
            oneZjRebar.ratio = 1
            DrawZj(oneZjRebar, onePt, zjCount)
        End If
    End Sub

    '绘制纵筋
    Public Sub DrawZj(ByVal pt As MxDrawPoint, ByVal info As String, ByVal isFz As Boolean, ByVal judgePolyline As MxDrawPolyline)
        ' Adds a rebar at a picked point. For a circular judgePolyline, dfb is the point's angle
        ' about the centre divided by 360, and ratio is its distance over the radius (distance 150
        ' on radius 200 gives 0.75). linexh is then the literal "xBhcHandle", which the circle
        ' drawing path does not parse. Otherwise the point is located by two proportions taken
        ' from the Bhc line entities, one along x and one along y.
        If PolylineUtil.IsCircle(judgePolyline) Then
            Dim judgeCircle As MxDrawCircle = PolylineUtil.ToCircle(judgePolyline)
            Dim G As Double = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(judgeCircle.Center, pt))
            Dim dis As Double = MxMath.GeometryMath.CalcDistance(judgeCircle.Center, pt, False)
            DrawZj(pt, info, "xBhcHandle", G / 360, "", 0, dis / judgeCircle.Radius, isFz)
        Else
            Dim startPtHanlde As String = ""
            Dim endPtHandle As String = ""
            Dim startProportion As Double = 0
            Dim endProportion As Double = 0
            Dim isSecond As Boolean = False
            Dim isThirdd As Boolean = False
            ' Bhc line entities are grouped by direction, each compared with its group's first
            ' entity through IsParallel with tolerance 0.001. Circle entities are skipped.
            Dim listCus As List(Of MxDrawCustomEntity) = GetListBhcCus()
            Dim listCusLine As New List(Of List(Of MxDrawCustomEntity))
            For Each onecus As MxDrawCustomEntity In listCus
                Dim isLIne As Integer = onecus.GetLong("IsLine") '0=Circle 1=Line
                Dim startPt As MxDrawPoint = onecus.GetPoint("LineStart")
                Dim endPt As MxDrawPoint = onecus.GetPoint("LineEnd")
                If isLIne = 0 Then
                    Continue For
                Else
                    '判断是否分组
                    Dim isinList As Boolean = False
                    For Each onelist As List(Of MxDrawCustomEntity) In listCusLine
                        Dim lineStartpt As MxDrawPoint = onelist(0).GetPoint("LineStart")
                        Dim lineEndpt As MxDrawPoint = onelist(0).GetPoint("LineEnd")
                        If MxMath.GeometryMath.IsParallel(startPt, endPt, lineStartpt, lineEndpt, 0.001, False) Then
                            onelist.Add(onecus)
                            isinList = True
                            Exit For
                        End If
                    Next

                    If isinList = False Then '设置新组

                        Dim listg As New List(Of MxDrawCustomEntity)
                        listg.Add(onecus)
                        listCusLine.Add(listg)
                    End If

                End If
            Next

            ' Each group supplies at most one reference, because Exit For follows each assignment.
            ' The first exactly vertical line (cx2=0) that the point projects onto sets the y
            ' reference. The first other such line sets the x reference, and a later non-vertical
            ' group can then set the y reference. Scanning stops once both exist. Example: line
            ' (0,0)-(400,0) and pt (100,50) give foot (100,0) and x proportion 100/400 = 0.25.
            For Each onelistcus As List(Of MxDrawCustomEntity) In listCusLine
                If isSecond Then
                    If isThirdd Then
                        Exit For
                    End If
                End If
                For Each aCus As MxDrawCustomEntity In onelistcus
                    Dim pLineindex As Integer = aCus.GetLong("LineIndex")
                    Dim startPt As MxDrawPoint = aCus.GetPoint("LineStart")
                    Dim endPt As MxDrawPoint = aCus.GetPoint("LineEnd")
                    If MxMath.GeometryMath.IsPointProjectOnSegment(pt, startPt, endPt) Then
                        Dim pjPt As MxDrawPoint = MxMath.GeometryMath.GetPedalPoint(pt.x, pt.y, startPt.x, startPt.y, endPt.x, endPt.y)
                        Dim cx2 As Double = endPt.x - startPt.x
                        Dim cy2 As Double = endPt.y - startPt.y
                        If cx2 = 0 Then '平行于Y
                            If isThirdd = False Then
                                Dim cy1 As Double = pjPt.y - startPt.y
                                startPtHanlde = CStr(pLineindex + 1)
                                startProportion = cy1 / cy2
                                isThirdd = True
                                Exit For
                            End If
                        Else
                            If isSecond = False Then
                                Dim cx1 As Double = pjPt.x - startPt.x
                                endPtHandle = CStr(pLineindex + 1)
                                endProportion = cx1 / cx2
                                isSecond = True
                                Exit For
                            ElseIf isThirdd = False Then
                                Dim cy1 As Double = pjPt.y - startPt.y
                                startPtHanlde = CStr(pLineindex + 1)
                                startProportion = cy1 / cy2
                                isThirdd = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
            ' Without both references nothing is drawn. ratio 1 is passed, and IsCanPut is not
            ' consulted on this path.
            If isSecond Then
                If isThirdd Then
                    DrawZj(pt, info, endPtHandle, endProportion, startPtHanlde, startProportion, 1, isFz)
                End If
            End If

        End If

    End Sub

    '绘制纵筋
    Public Sub DrawZj(ByVal putPoint As MxDrawPoint, ByVal info As String, ByVal linexh As String, ByVal dfb As Double, ByVal linexh1 As String, ByVal dfb1 As Double, ByVal ratio As Double, ByVal isFz As Boolean)
        ' Builds a record with id count+1 and isEdit 1. isjj is 0 only when neither proportion is
        ' 0 or 1, and 1 otherwise, since both later branches give 1. So dfb 0.5 with dfb1 0.3
        ' gives 0, while a circle rebar, whose dfb1 is 0, gives 1. isFz forces isjj 4 and an empty
        ' info; GetZjStr and GetListZjName skip such records.
        Dim zjCount = GetZjCount()
        Dim oneZjRebar As New LongitudinalRebar
        oneZjRebar.id = zjCount + 1
        oneZjRebar.info = info
        oneZjRebar.linexh = linexh
        oneZjRebar.dfb = dfb
        oneZjRebar.linexh1 = linexh1
        oneZjRebar.dfb1 = dfb1
        If dfb <> 0 AndAlso dfb1 <> 0 AndAlso dfb <> 1 AndAlso dfb1 <> 1 Then
            oneZjRebar.isjj = 0
        ElseIf dfb1 = 1 Then
            oneZjRebar.isjj = 1
        Else
            oneZjRebar.isjj = 1
        End If
        If isFz Then
            oneZjRebar.isjj = 4
            oneZjRebar.info = ""
        End If

        oneZjRebar.isEdit = 1
        oneZjRebar.ratio = ratio
        DrawZj(oneZjRebar, putPoint, zjCount)
    End Sub

    ''' <summary>
    ''' Creates the entity carrying the full record plus its point under CircleIntersec, then
    ''' appends the record and the entity's handle through AddLongitudinalRebar, which recounts with
    ''' GetZjCount. No spacing check happens here; of the DrawZj overloads, only the Bhc-entity one
    ''' calls IsCanPut.
    ''' </summary>
    Public Sub DrawZj(ByVal pL As LongitudinalRebar, ByVal zjPt As MxDrawPoint, ByVal zjCount As Integer)
        Dim cus As MxDrawCustomEntity = DrawXInstance.CreateMxCustomEntity(mCadObj, "CxSymbleRebar")
        cus.BeginSetValue()
        cus.SetString("X:Type", "L:Handle:")
        cus.SetString("X:Handle", GetHandle)
        cus.SetLong("L:ZjId", pL.id)
        cus.SetString("L:ZjInfo", pL.info)
        cus.SetString("L:linexh", pL.linexh)
        cus.SetDouble("L:dfb", pL.dfb)
        cus.SetString("L:linexh1", pL.linexh1)
        cus.SetDouble("L:dfb1", pL.dfb1)
        cus.SetLong("L:isjj", pL.isjj)
        cus.SetLong("L:Edit:isSelect", pL.isEdit)
        cus.SetDouble("L:Edit:ratio", pL.ratio)
        cus.SetPoint("CircleIntersec", zjPt)
        cus.Layer = "Layer" + CStr(mDrawingId) + "-Symbles"
        XComponentParam.SetEntityDrawOrder(mCadObj, cus.ObjectID, "RebarRad")
        cus.EntSetValue()
        AddLongitudinalRebar(pL, cus.handle)
    End Sub

    ''' <summary>
    ''' Pairs record i with the handle at L:Handle:i and updates the matching entity and record
    ''' together. Converting to Fz sets isjj 4 and clears info. Converting back recomputes isjj from
    ''' the entity's dfb and dfb1 by the rule used in DrawZj, so dfb 0.5 with dfb1 0 gives 1; info
    ''' is not restored. The list is then stored and AssertAll touches every dependent.
    ''' </summary>
    Public Sub ChangeZjToFz(ByVal listZjCus As List(Of MxDrawCustomEntity), ByVal isZjToFz As Boolean)

        Dim listRebar As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        For i As Integer = 0 To listRebar.Count - 1
            Dim rebarHandle As String = mCus.GetString("L:Handle:" + CStr(i))
            For Each cus As MxDrawCustomEntity In listZjCus
                If cus.handle = rebarHandle Then
                    Dim pL As LongitudinalRebar = listRebar(i)
                    If isZjToFz Then
                        cus.SetLong("L:isjj", 4)
                        cus.SetString("L:ZjInfo", "")
                        pL.isjj = 4
                        pL.info = ""
                    Else
                        Dim dfb As Double = cus.GetDouble("L:dfb")
                        Dim dfb1 As Double = cus.GetDouble("L:dfb1")
                        If dfb <> 0 AndAlso dfb1 <> 0 AndAlso dfb <> 1 AndAlso dfb1 <> 1 Then
                            cus.SetLong("L:isjj", 0)
                            pL.isjj = 0
                        ElseIf dfb1 = 1 Then
                            cus.SetLong("L:isjj", 1)
                            pL.isjj = 1
                        Else
                            cus.SetLong("L:isjj", 1)
                            pL.isjj = 1
                        End If
                    End If
                    Exit For
                End If
            Next
        Next
        SetListLongitudinalRebar(listRebar)
        AssertAll()
    End Sub

    ''' <summary>
    ''' Rejects a point closer than 20 to any drawn longitudinal rebar: existing (100,100) and new
    ''' (110,110) are about 14.1 apart, so the result is False. Only entities whose handles still
    ''' resolve are checked.
    ''' </summary>
    Public Function IsCanPut(ByVal pPoint As MxDrawPoint) As Boolean
        Dim listCus As List(Of MxDrawCustomEntity) = GetListZjCus()
        For Each cus As MxDrawCustomEntity In listCus
            Dim pt As MxDrawPoint = cus.GetPoint("CircleIntersec")
            Dim value As Double = MxMath.GeometryMath.CalcDistance(pPoint, pt, False)
            If value < 20 Then
                Return False
            End If
        Next
        Return True
    End Function

    '获取纵筋
    Public Function GetZjStr(ByRef isErr As Boolean) As String
        ' Groups non-Fz records (isjj 4 excluded) by exact info, in order of first appearance, and
        ' joins "count+info" with "+", so infos A, A, B give "2A+1B". isErr is only set to True
        ' here, so the caller supplies its starting value; any group with an empty info sets it.
        ' With no records the result is "", because Mid past the end returns an empty string.
        Dim zjStr As String = ""
        Dim listGroupRebar As New List(Of List(Of LongitudinalRebar))
        Dim listZj As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        For Each pZj As LongitudinalRebar In listZj
            If pZj.isjj = 4 Then
                Continue For
            End If
            Dim isIn As Boolean = False
            For Each onelistzj As List(Of LongitudinalRebar) In listGroupRebar
                If pZj.info = onelistzj(0).info Then
                    onelistzj.Add(pZj)
                    isIn = True
                    Exit For
                End If
            Next
            If isIn = False Then
                Dim listgro As New List(Of LongitudinalRebar)
                listgro.Add(pZj)
                listGroupRebar.Add(listgro)
            End If
        Next

        For Each onelistzj As List(Of LongitudinalRebar) In listGroupRebar
            If onelistzj(0).info = "" Then
                isErr = True
            End If
            zjStr += "+" + CStr(onelistzj.Count) + onelistzj(0).info
        Next
        zjStr = Mid(zjStr, 2)
        Return zjStr
    End Function

    '-----纵筋-----
    Public Function GetListZjName() As List(Of String)
        '获取纵筋名称
        Dim listGr As New List(Of List(Of LongitudinalRebar))
        ' Groups as GetZjStr does, but each name is "2" followed by the info regardless of group
        ' size, so info "A" gives "2A". The five fixed names are appended when absent, so the
        ' returned list is never empty.
        Dim listZj As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        For Each pZj As LongitudinalRebar In listZj
            If pZj.isjj = 4 Then
                Continue For
            End If
            Dim isIn As Boolean = False
            For Each onelistzj As List(Of LongitudinalRebar) In listGr
                If pZj.info = onelistzj(0).info Then
                    onelistzj.Add(pZj)
                    isIn = True
                    Exit For
                End If
            Next
            If isIn = False Then
                Dim listgro As New List(Of LongitudinalRebar)
                listgro.Add(pZj)
                listGr.Add(listgro)
            End If
        Next
        Dim listName As New List(Of String)
        For Each onelistzj As List(Of LongitudinalRebar) In listGr
            Dim oneStr As String = CStr(2) + onelistzj(0).info
            listName.Add(oneStr)
        Next

        Dim hsListName As New List(Of String)
        hsListName.Add("ZJ")
        hsListName.Add("ZJM")
        hsListName.Add("2050ZJC")
        hsListName.Add("2050ZJMA")
        hsListName.Add("2050ZJMB")
        For Each str As String In hsListName
            If Not listName.Contains(str) Then
                listName.Add(str)
            End If
        Next
        Return listName
    End Function

    '获取箍筋
    Public Function GetGjStr(ByRef isErr As Boolean) As String
        ' Hoop counterpart of GetZjStr without counts: distinct infos in first-seen order joined
        ' by "+", so A, A, B give "A+B". An empty info sets isErr.
        Dim gjStr As String = ""
        Dim listGr As New List(Of List(Of HoopingRebar))
        Dim listGj As List(Of HoopingRebar) = GetListHoopingRebar()
        For Each pGj As HoopingRebar In listGj
            Dim isIn As Boolean = False
            For Each onelistgj As List(Of HoopingRebar) In listGr
                If pGj.info = onelistgj(0).info Then
                    onelistgj.Add(pGj)
                    isIn = True
                    Exit For
                End If
            Next
            If isIn = False Then
                Dim listgro As New List(Of HoopingRebar)
                listgro.Add(pGj)
                listGr.Add(listgro)
            End If
        Next
        For Each onelistgj As List(Of HoopingRebar) In listGr
            If onelistgj(0).info = "" Then
                isErr = True
            End If
            gjStr += "+" + onelistgj(0).info
        Next
        gjStr = Mid(gjStr, 2)
        Return gjStr
    End Function

    Public Function GetListGjName() As List(Of String)
        ' Distinct hoop infos in first-seen order, followed by the four fixed names when they are
        ' absent.
        Dim listGr As New List(Of List(Of HoopingRebar))
        Dim listGj As List(Of HoopingRebar) = GetListHoopingRebar()
        For Each pGj As HoopingRebar In listGj
            Dim isIn As Boolean = False
            For Each onelistgj As List(Of HoopingRebar) In listGr
                If pGj.info = onelistgj(0).info Then
                    onelistgj.Add(pGj)
                    isIn = True
                    Exit For
                End If
            Next
            If isIn = False Then
                Dim listgro As New List(Of HoopingRebar)
                listgro.Add(pGj)
                listGr.Add(listgro)
            End If
        Next

        Dim listName As New List(Of String)
        For Each onelistgj As List(Of HoopingRebar) In listGr
            listName.Add(onelistgj(0).info)
        Next

        Dim hsListName As New List(Of String)
        hsListName.Add("GJ")
        hsListName.Add("ZJX")
        hsListName.Add("GJA1")
        hsListName.Add("GJA2")
        For Each str As String In hsListName
            If Not listName.Contains(str) Then
                listName.Add(str)
            End If
        Next
        Return listName
    End Function

    ''' <summary>
    ''' Renames longitudinal infos by position. Each "+" part of oldStr and newStr is reduced to its
    ''' first match of Z[A-Z0-9]+, or an empty string when there is none. When both have the same
    ''' number of parts, every record whose own first match equals old name i gets info = new name
    ''' i; only the matched token is kept, and text around it is dropped. Renames run in order and
    ''' can chain: old "2ZA+2ZB" with new "2ZB+2ZC" turns ZA records into ZB, then all ZB records
    ''' into ZC.
    ''' </summary>
    Public Sub UpDataListZj(ByVal oldStr As String, ByVal newStr As String)
        Dim oldStrSplit As String() = oldStr.Split("+"c)
        Dim oldNames As New List(Of String)
        For i As Integer = 0 To oldStrSplit.Length - 1
            Dim match As Match = Regex.Match(oldStrSplit(i), "Z[A-Z0-9]+")
            oldNames.Add(match.Value)
        Next

        Dim newStrSplit As String() = newStr.Split("+"c)
        Dim newNames As New List(Of String)
        For i As Integer = 0 To newStrSplit.Length - 1
            Dim match As Match = Regex.Match(newStrSplit(i), "Z[A-Z0-9]+")
            newNames.Add(match.Value)
        Next

        If oldNames.Count = newNames.Count Then
            Dim listZj As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
            For i As Integer = 0 To oldNames.Count - 1
                For Each ponezj As LongitudinalRebar In listZj
                    Dim match As Match = Regex.Match(ponezj.info, "Z[A-Z0-9]+")
                    If match.Value = oldNames(i) Then
                        ponezj.info = newNames(i)
                    End If
                Next
            Next
            SetListLongitudinalRebar(listZj)
            ' Entity i is reached through L:Handle:i, so every handle must still resolve; a
            ' Nothing from GetCusByType raises NullReferenceException on the next line.
            For i As Integer = 0 To listZj.Count - 1
                Dim srcus1 As MxDrawCustomEntity = GetCusByType("L:Handle:" + CStr(i))
                srcus1.SetString("L:ZjInfo", listZj(i).info)
                srcus1.AssertWriteEnabled()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Finds the record whose stored handle equals currCus.handle, sets its info and stores the
    ''' list. If no handle matches, only currCus changes.
    ''' </summary>
    Public Sub UpDataZj(ByVal currCus As MxDrawCustomEntity, ByVal newStr As String)
        Dim listZj As List(Of LongitudinalRebar) = GetListLongitudinalRebar()
        For i As Integer = 0 To listZj.Count - 1
            Dim handleStr As String = mCus.GetString("L:Handle:" + CStr(i))
            If handleStr = currCus.handle Then
                listZj(i).info = newStr
                Exit For
            End If
        Next
        SetListLongitudinalRebar(listZj)
        currCus.SetString("L:ZjInfo", newStr)
        currCus.AssertWriteEnabled()
    End Sub

    ''' <summary>
    ''' Same positional, chaining rename as UpDataListZj, but on whole "+" parts without token
    ''' extraction. Hoop entities get the new info without an AssertWriteEnabled call.
    ''' </summary>
    Public Sub UpDataListGj(ByVal oldStr As String, ByVal newStr As String)
        Dim oldStrSplit As String() = oldStr.Split("+"c)
        Dim oldNames As New List(Of String)
        For i As Integer = 0 To oldStrSplit.Length - 1
            oldNames.Add(oldStrSplit(i))
        Next

        Dim newStrSplit As String() = newStr.Split("+"c)
        Dim newNames As New List(Of String)
        For i As Integer = 0 To newStrSplit.Length - 1
            newNames.Add(newStrSplit(i))
        Next

        If oldNames.Count = newNames.Count Then
            Dim listGj As List(Of HoopingRebar) = GetListHoopingRebar()
            For i As Integer = 0 To oldNames.Count - 1
                For Each ponegj As HoopingRebar In listGj
                    If ponegj.info = oldNames(i) Then
                        ponegj.info = newNames(i)
                    End If
                Next
            Next
            SetListHoopingRebar(listGj)
            For i As Integer = 0 To listGj.Count - 1
                ' Same requirement as in UpDataListZj: each H:Handle:i must still resolve.
                Dim currCUs As MxDrawCustomEntity = GetCusByType("H:Handle:" + CStr(i))
                currCUs.SetString("H:GjInfo", listGj(i).info)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hoop counterpart of UpDataZj; an unmatched handle changes only currCus.
    ''' </summary>
    Public Sub UpDataGj(ByVal currCus As MxDrawCustomEntity, ByVal newStr As String)
        Dim listGj As List(Of HoopingRebar) = GetListHoopingRebar()
        For i As Integer = 0 To listGj.Count - 1
            Dim handleStr As String = mCus.GetString("H:Handle:" + CStr(i))
            If handleStr = currCus.handle Then
                listGj(i).info = newStr
                Exit For
            End If
        Next
        SetListHoopingRebar(listGj)
        currCus.SetString("H:GjInfo", newStr)
    End Sub

    Public Sub UpEncryptionArea(ByVal newStr As String)
        ' Null or empty input does nothing. Otherwise the text is upper-cased, full-width "（"
        ' becomes "(", and spaces are removed before matching. Only the matched part is stored. A
        ' failed match leaves mEncryptionArea unchanged and shows the pattern's Explain text.
        If newStr Is Nothing OrElse newStr = "" Then Exit Sub
        newStr = newStr.ToUpper
        newStr = newStr.Replace("（", "(")
        newStr = newStr.Replace(" ", "")
        Dim reg As RenraRio.DB.AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("mEncryptionArea")
        Dim match As Match = Regex.Match(newStr, reg.Value)
        If match.Success = True Then
            mEncryptionArea = match.Value
        Else
            MsgBox(reg.Explain, , "错误")
        End If
    End Sub

    '获取绑定边生成的绑定点
    Public Function GetListBhcLine(ByVal bhcPolyline As MxDrawPolyline) As List(Of MxDrawLine)
        ' Turns the inset polyline into an ordered edge list for rebar indexing. Colinear vertices
        ' are merged (tolerance 1), segments are oriented by certainCxline, and the shared base
        ' lines are set for Sort2. Each edge is then extended 5000 past its end and before its
        ' start. The nearest crossing with another edge beyond distance 1 is accepted when the new
        ' piece's midpoint lies inside the polygon, and the crossed edge is split there. Lines
        ' appended during the loop are processed too, up to maxLineCount. SortListBhcLine fixes
        ' the final order.
        Dim mergedPolyline As MxDrawPolyline = PolylineUtil.MergeColinearPoint(bhcPolyline, 1)
        Dim cxLines As List(Of CxLine) = CxGeometryUtil.PolylineToCxLines(mergedPolyline)
        Dim mstartPt As New MxDrawPoint
        Dim mendPt As New MxDrawPoint
        bhcPolyline.GetBoundingBox(mstartPt, mendPt)
        Dim pdangli As New MxDrawPoint
        Dim pdangliy As New MxDrawPoint
        pdangli.x = mstartPt.x + 100000
        pdangli.y = mstartPt.y
        pdangliy.x = mstartPt.x
        pdangliy.y = mstartPt.y + 100000
        ' These assignments feed Sort2 inside SortListBhcLine, so they must come before the sort
        ' at the end.
        baseLine1 = GraphicConstruct.ConstructLine(mstartPt, pdangli)
        baseLine2 = GraphicConstruct.ConstructLine(mstartPt, pdangliy)
        certainCxline(cxLines)

        Dim listLine As New List(Of MxDrawLine)
        For Each pCx As CxLine In cxLines
            Dim mline As MxDrawLine = pCx.mEntity
            listLine.Add(mline)
        Next

        ' Caps growth: with 4 starting edges, processing stops once the list holds more than 12
        ' lines.
        Dim maxLineCount As Integer = listLine.Count * 3 '最大线的数量
        Dim lineIndex As Integer = 0
        While lineIndex <= listLine.Count - 1
            If listLine.Count > maxLineCount Then
                Exit While
            End If
            Dim oneLine As MxDrawLine = listLine(lineIndex)
            '创造延长线1
            Dim pt1 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(oneLine.StartPoint, oneLine.EndPoint, 5000.0)
            Dim ptline As MxDrawLine = New MxDrawLine
            ptline.StartPoint = oneLine.EndPoint
            ptline.EndPoint = pt1
            ' Extensions already covered by a line touching this edge's end are skipped. The
            ' second extension checks its end point, which is this edge's start, by passing
            ' isEnd=True.
            If Not isHaveSameLineAndInter(ptline, listLine) Then
                Dim maxdis As Double = Double.MaxValue
                Dim maxInterpt As MxDrawPoint = New MxDrawPoint
                Dim maxInterLine As MxDrawLine = New MxDrawLine
                For Each aline As MxDrawLine In listLine
                    ' oneLine itself is excluded by comparing hash codes.
                    If aline.GetHashCode() = oneLine.GetHashCode() Then '自己线 不判读
                        Continue For
                    Else
                        If MxMath.GeometryMath.IsTwoLineIntersect(aline.StartPoint, aline.EndPoint, ptline.StartPoint, ptline.EndPoint, False, False) Then
                            'aline 自己 首尾  ptline 延长线 首尾
                            Dim interpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(aline.StartPoint, aline.EndPoint, ptline.StartPoint, ptline.EndPoint)
                            If Not interpt Is Nothing Then
                                Dim curr_ = MxMath.GeometryMath.CalcDistance(ptline.StartPoint, interpt, False)
                                ' Crossings within 1 of the anchor are ignored, because edges
                                ' adjoining oneLine meet it right at that point.
                                If curr_ > 1 Then
                                    If curr_ < maxdis Then
                                        maxdis = curr_
                                        maxInterpt = interpt
                                        maxInterLine = aline
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                If maxdis <> Double.MaxValue Then
                    '连接延长线和自己线段，检查是否在bg边内部
                    Dim centerpt = MxMath.GeometryMath.GetCenterPoint(maxInterpt, oneLine.EndPoint)
                    ' Only extensions that run through the inside of the polygon become lines. The
                    ' test uses the unmerged Bhc polyline.
                    If PolylineUtil.IsPointInPolygon(centerpt, bhcPolyline) = True Then
                        ptline.EndPoint = maxInterpt

                        ' The crossed edge is cut at the crossing: maxInterLine is shortened to
                        ' end there, and ptline1 takes the rest. Crossing (0,0)-(400,0) at (390,0)
                        ' keeps the 390 piece and drops the 10-long remainder, since ptdis1 must
                        ' exceed 10. A shortened edge under 10 is removed.
                        Dim ptline1 As New MxDrawLine
                        ptline1.StartPoint = maxInterpt
                        ptline1.EndPoint = maxInterLine.EndPoint
                        maxInterLine.EndPoint = maxInterpt
                        listLine.Add(ptline)
                        Dim ptdis1 As Double = MxMath.GeometryMath.CalcDistance(ptline1.StartPoint, ptline1.EndPoint, False)
                        If ptdis1 > 10 Then
                            listLine.Add(ptline1)
                        End If
                        Dim ptdis2 As Double = MxMath.GeometryMath.CalcDistance(maxInterLine.StartPoint, maxInterLine.EndPoint, False)
                        If ptdis2 < 10 Then
                            listLine.Remove(maxInterLine)
                        End If
                    End If
                End If
            End If

            ' Re-read because a removal above can shift the list, so lineIndex may now point at a
            ' different line.
            oneLine = listLine(lineIndex)
            '创造延长线2
            Dim pt2 As MxDrawPoint = MxMath.GeometryMath.GetExtendPoint(oneLine.EndPoint, oneLine.StartPoint, 5000.0)
            Dim ptline2 As MxDrawLine = New MxDrawLine
            ptline2.StartPoint = pt2
            ptline2.EndPoint = oneLine.StartPoint
            If Not isHaveSameLineAndInter(ptline2, listLine, True) Then
                Dim maxdis As Double = Double.MaxValue
                Dim maxInterpt As MxDrawPoint = New MxDrawPoint
                Dim maxInterLine As MxDrawLine = New MxDrawLine
                For Each aline As MxDrawLine In listLine
                    If aline.GetHashCode() = oneLine.GetHashCode() Then '自己线 不判读
                        Continue For
                    Else
                        If MxMath.GeometryMath.IsTwoLineIntersect(aline.StartPoint, aline.EndPoint, ptline2.StartPoint, ptline2.EndPoint, False, False) Then
                            'aline 自己 首尾  ptline 延长线 首尾
                            Dim interpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(aline.StartPoint, aline.EndPoint, ptline2.StartPoint, ptline2.EndPoint)
                            If Not interpt Is Nothing Then
                                ' Distance is measured from ptline2.EndPoint, which is oneLine's
                                ' start, the anchor of this backward extension.
                                Dim curr_ = MxMath.GeometryMath.CalcDistance(ptline2.EndPoint, interpt, False)
                                If curr_ > 1 Then
                                    If curr_ < maxdis Then
                                        maxdis = curr_
                                        maxInterpt = interpt
                                        maxInterLine = aline
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                If maxdis <> Double.MaxValue Then
                    '1.连接延长线和自己线段，检查是否在bg边内部
                    Dim centerpt = MxMath.GeometryMath.GetCenterPoint(maxInterpt, oneLine.StartPoint)
                    If PolylineUtil.IsPointInPolygon(centerpt, bhcPolyline) = True Then
                        ptline2.StartPoint = maxInterpt

                        Dim ptline3 As New MxDrawLine
                        ptline3.StartPoint = maxInterpt
                        ptline3.EndPoint = maxInterLine.EndPoint
                        maxInterLine.EndPoint = maxInterpt
                        listLine.Add(ptline2)
                        Dim ptdis1 As Double = MxMath.GeometryMath.CalcDistance(ptline3.StartPoint, ptline3.EndPoint, False)
                        If ptdis1 > 10 Then
                            listLine.Add(ptline3)
                        End If
                        Dim ptdis2 As Double = MxMath.GeometryMath.CalcDistance(maxInterLine.StartPoint, maxInterLine.EndPoint, False)
                        If ptdis2 < 10 Then
                            listLine.Remove(maxInterLine)
                        End If
                    End If
                End If
            End If


            lineIndex += 1
        End While
        ' Sorting sets final positions, so the linexh indices stored on rebars refer to this
        ' order, and a changed outline can shift them.
        SortListBhcLine(listLine)
        Return listLine
    End Function

    '排序bgclist
    Public Sub SortListBhcLine(ByRef listLine As List(Of MxDrawLine))
        ' Groups colinear lines (tolerance 5), each compared with its group's first line, and
        ' orders the groups with Sort2. Within a group, lines are sorted by start y when the first
        ' line's angle rounds to exactly 90 degrees, and by start x otherwise. listLine is emptied
        ' and refilled in that order.
        Dim listLineGr As New List(Of List(Of MxDrawLine))
        While Not listLine.Count = 0
            Dim isIn As Boolean = False
            For Each oneListd As List(Of MxDrawLine) In listLineGr
                If MxMath.GeometryMath.IsTwoLineColinear(oneListd(0).StartPoint, oneListd(0).EndPoint, listLine(0).StartPoint, listLine(0).EndPoint, 5) Then
                    oneListd.Add(listLine(0))
                    isIn = True
                    Exit For
                End If
            Next
            If isIn = False Then
                Dim newOneList As New List(Of MxDrawLine)
                newOneList.Add(listLine(0))
                listLineGr.Add(newOneList)
            End If
            ' Remove takes out the first element equal to listLine(0), so the loop ends once every
            ' line has been placed in a group.
            listLine.Remove(listLine(0))
        End While

        Dim sort2 As New Sort2()
        listLineGr.Sort(sort2)
        Dim sort3 As New Sort3()
        Dim sort4 As New Sort4()
        For Each oneList As List(Of MxDrawLine) In listLineGr
            ' The angle is converted to Integer, so 89.6 becomes 90 and the group sorts by y,
            ' while a group at 270 sorts by x.
            Dim currAngel As Integer = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(oneList(0).StartPoint, oneList(0).EndPoint))
            If currAngel = 90 Then
                oneList.Sort(sort4)
            Else
                oneList.Sort(sort3)
            End If
        Next
        listLine.Clear()
        For Each oneList As List(Of MxDrawLine) In listLineGr
            listLine.AddRange(oneList)
        Next
    End Sub
    ''' <summary>
    ''' Draws each line's list index as a text entity at its midpoint, showing the order used for
    ''' rebar indexing.
    ''' </summary>
    Public Sub test1(ByVal allLine As List(Of MxDrawLine))
        Dim index As Integer = 0
        For Each pLine As MxDrawLine In allLine
            Dim midPt As MxDrawPoint = MxMath.GeometryMath.GetCenterPoint(pLine.StartPoint, pLine.EndPoint)
            Dim indexText As MxDrawText = GraphicConstruct.ConstructText(CStr(index), midPt, 0, 100)
            mCadObj.DrawEntity(indexText)
            index += 1
        Next
    End Sub

    '检查原先画的线段中是否包含,即延长线是否相交
    Public Function isHaveSameLineAndInter(ByVal pl As MxDrawLine, ByVal listLine As List(Of MxDrawLine), Optional ByVal isEnd As Boolean = False) As Boolean
        ' Returns True when IsSegmentCoverSegment reports an existing line covering pl and that
        ' line has an endpoint within 1 of pl's start (isEnd False) or pl's end (isEnd True).
        For Each aline As MxDrawLine In listLine
            '相交部分
            If MxMath.GeometryMath.IsSegmentCoverSegment(pl.StartPoint, pl.EndPoint, aline.StartPoint, aline.EndPoint, False) = True Then
                If isEnd = False Then
                    If MxMath.GeometryMath.IsSamePoint(pl.StartPoint, aline.StartPoint, 1) = True OrElse
                    MxMath.GeometryMath.IsSamePoint(pl.StartPoint, aline.EndPoint, 1) = True Then
                        Return True
                    End If
                Else
                    If MxMath.GeometryMath.IsSamePoint(pl.EndPoint, aline.StartPoint, 1) = True OrElse
                    MxMath.GeometryMath.IsSamePoint(pl.EndPoint, aline.EndPoint, 1) = True Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    '确保xy方向正确
    Public Sub certainCxline(ByRef col As List(Of CxLine))
        ' Orients each segment left to right, so (500,0)-(0,0) becomes (0,0)-(500,0). When the x
        ' difference is under 1, the segment is treated as vertical and oriented bottom to top. A
        ' start-minus-end x difference of exactly 1 is left as it is.
        For Each pCx As CxLine In col
            If pCx.StartPt.x - pCx.EndPt.x > 1 Then
                Dim sp As MxDrawPoint = pCx.StartPt
                pCx.StartPt = pCx.EndPt
                pCx.EndPt = sp
            ElseIf Math.Abs(pCx.StartPt.x - pCx.EndPt.x) < 1 Then
                If pCx.StartPt.y - pCx.EndPt.y > 1 Then
                    Dim sp As MxDrawPoint = pCx.StartPt
                    pCx.StartPt = pCx.EndPt
                    pCx.EndPt = sp
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Draws a polyline of a CxBox built from pt and 10.
    ''' </summary>
    Public Sub test(ByVal pt As MxDrawPoint)
        Dim box As FenreNexCommon.Box.CxBox = New FenreNexCommon.Box.CxBox(pt, 10)
        Dim pline As MxDrawPolyline = box.ToPolyline
        mCadObj.DrawEntity(pline)
    End Sub

    ''' <summary>
    ''' Orders edge groups by the integer angle of each group's first line, with 360 treated as 0
    ''' and the smaller angle first. Groups with equal integer angles are ordered by position.
    ''' Vertical groups (90 or 270) are ordered by where they cross baseLine1, measured from where
    ''' that line meets baseLine2, nearer first. Missing or degenerate intersections compare equal.
    ''' Relies on the shared base lines set by GetListBhcLine.
    ''' </summary>
    Public Class Sort2
        Implements IComparer(Of List(Of MxDrawLine))

        Public Function Compare(ByVal x As List(Of MxDrawLine), ByVal y As List(Of MxDrawLine)) As Integer Implements System.Collections.Generic.IComparer(Of List(Of MxDrawLine)).Compare
            If x.Equals(y) Then
                Return 0
            Else
                Dim currAngel1 As Integer = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(x(0).StartPoint, x(0).EndPoint))
                Dim currAngel2 As Integer = MxMath.GeometryMath.RadianToAngle(MxMath.GeometryMath.GetLineRadian(y(0).StartPoint, y(0).EndPoint))
                ' Treating 360 as 0 makes a line at 360 degrees count as parallel to one at 0.
                If currAngel1 = 360 Then currAngel1 = 0
                If currAngel2 = 360 Then currAngel2 = 0
                If Math.Abs(currAngel1 - currAngel2) < 1 Then '相同角度
                    If Math.Abs(currAngel1 - 90) < 1 OrElse Math.Abs(currAngel1 - 270) < 1 Then
                        Dim xpjpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine1.StartPoint, baseLine1.EndPoint, x(0).StartPoint, x(0).EndPoint)
                        Dim ypjpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine1.StartPoint, baseLine1.EndPoint, y(0).StartPoint, y(0).EndPoint)
                        If xpjpt Is Nothing Then Return 0
                        If ypjpt Is Nothing Then Return 0
                        Dim intpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(xpjpt, ypjpt, baseLine2.StartPoint, baseLine2.EndPoint)
                        If intpt Is Nothing Then Return 0
                        Dim xdis As Double = MxMath.GeometryMath.CalcDistance(xpjpt, intpt, False)
                        Dim ydis As Double = MxMath.GeometryMath.CalcDistance(ypjpt, intpt, False)
                        If xdis > ydis Then
                            Return 1
                        ElseIf xdis < ydis Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        ' For other parallel groups, xpjpt comes from y's line and ypjpt from x's.
                        ' With the same comparison, the group that crosses baseLine2 farther from
                        ' the corner therefore sorts first.
                        Dim ypjpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine2.StartPoint, baseLine2.EndPoint, x(0).StartPoint, x(0).EndPoint)
                        Dim xpjpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(baseLine2.StartPoint, baseLine2.EndPoint, y(0).StartPoint, y(0).EndPoint)
                        If xpjpt Is Nothing Then Return 0
                        If ypjpt Is Nothing Then Return 0
                        Dim intpt As MxDrawPoint = MxMath.GeometryMath.GetTwoLineIntersectPoint(xpjpt, ypjpt, baseLine1.StartPoint, baseLine1.EndPoint)
                        If intpt Is Nothing Then Return 0
                        Dim xdis As Double = MxMath.GeometryMath.CalcDistance(xpjpt, intpt, False)
                        Dim ydis As Double = MxMath.GeometryMath.CalcDistance(ypjpt, intpt, False)
                        If xdis > ydis Then
                            Return 1
                        ElseIf xdis < ydis Then
                            Return -1
                        Else
                            Return 0
                        End If
                    End If
                Else
                    If currAngel1 > currAngel2 Then
                        Return 1
                    ElseIf currAngel1 < currAngel2 Then
                        Return -1
                    Else
                        Return 0
                    End If
                End If
            End If


        End Function

    End Class

    ''' <summary>
    ''' Ascending by start x; SortListBhcLine uses it for groups that are not at 90 degrees.
    ''' </summary>
    Public Class Sort3
        Implements IComparer(Of MxDrawLine)
        ' 升序
        Public Function Compare(ByVal x As MxDrawLine, ByVal y As MxDrawLine) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawLine).Compare
            If x.StartPoint.x < y.StartPoint.x Then
                Return -1
            ElseIf x.StartPoint.x > y.StartPoint.x Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Ascending by start y; SortListBhcLine uses it for groups at exactly 90 degrees.
    ''' </summary>
    Public Class Sort4
        Implements IComparer(Of MxDrawLine)
        ' 升序
        Public Function Compare(ByVal x As MxDrawLine, ByVal y As MxDrawLine) As Integer Implements System.Collections.Generic.IComparer(Of MxDrawLine).Compare
            If x.StartPoint.y < y.StartPoint.y Then
                Return -1
            ElseIf x.StartPoint.y > y.StartPoint.y Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
End Class
End Namespace
