' Prompts the user to pick entities, either by one click on the highlighted entity or, unless
' click-only mode is set, by two clicks that frame a rectangle. OnDynWorldDraw runs during the
' prompt, records the entity under the cursor in ActivityEntity, and draws the highlight, the pick
' square and the rubber-band frame. OngoData reads ActivityEntity and framePt to decide what each
' click means. Results land in _EntityArr and _mxPt, which the read-only properties expose.
Imports MxDrawXLib
Imports AxMxDrawXLib
Imports RaldaZa.MxBase.MxGraphic
Public Class PickObject
    Inherits PickBase
    Public Sub New(CadObj As MxCadDraw)
        MyBase.New(CadObj)
    End Sub
    ''' <summary>
    ''' With clickPick True, only clicks on a highlighted entity are accepted and frame selection is
    ''' off.
    ''' </summary>
    Public Sub New(CadObj As MxCadDraw, clickPick As Boolean)
        MyBase.New(CadObj)
        Me.IsclickPick = clickPick
    End Sub
    Public ReadOnly Property EntityArr As MxDrawEntity()
        Get
            Return _EntityArr
        End Get
    End Property
    Public ReadOnly Property MxEntity As MxEntity
        Get
            If (MxEntitys Is Nothing OrElse MxEntitys.Count = 0) Then
                Return Nothing
            End If
            Return MxEntitys(0)
        End Get
    End Property
    ''' <summary>
    ''' Each read builds a new list that wraps every picked entity through CadObj.CreateMxEntity.
    ''' The list is empty before any pick.
    ''' </summary>
    Public ReadOnly Property MxEntitys As List(Of MxEntity)
        Get
            Dim list As New List(Of MxEntity)()
            If _EntityArr Is Nothing Then
                Return list
            End If

            For i As Integer = 0 To _EntityArr.Length - 1
                list.Add(CadObj.CreateMxEntity(_EntityArr(i)))
            Next

            Return list
        End Get
    End Property
    Public ReadOnly Property Entity As MxDrawEntity
        Get
            If (_EntityArr Is Nothing OrElse _EntityArr.Length = 0) Then
                Return Nothing
            End If
            Return _EntityArr(0)
        End Get
    End Property
    Private IsclickPick As Boolean
    ''' <summary>
    ''' First frame corner while a frame selection is pending, otherwise Nothing.
    ''' </summary>
    Private framePt As MxDrawPoint = Nothing
    Dim _EntityArr As MxDrawEntity() = Nothing
    Private ActivityEntity As MxDrawEntity '随着鼠标所在位置，时刻捕捉的实体
    Dim _mxPt As MxDrawPoint = Nothing
    Public ReadOnly Property MxPt As MxDrawPoint
        Get
            Return _mxPt
        End Get
    End Property
    Dim LayerName As String
    Dim ExpendLen As Double = 7
    ''' <summary>
    ''' Linked components are shielded and the pick controls disabled for the whole prompt loop,
    ''' then restored in reverse order.
    ''' </summary>
    Protected Overrides Function Ongo(getPoint As MxDrawUiPrPoint, Optional layerNames As String = "") As MCAD_McUiPrStatus
        LayerName = layerNames
        CadObj.MangerLinkComponet.Shield()
        SetControlsEnable(False)
        Dim status = OngoData(getPoint, layerNames)
        SetControlsEnable(True)
        CadObj.MangerLinkComponet.ReShield()
        Return status

    End Function

    Private Sub SetControlsEnable(bn As Boolean)

        For Each item In CadObj.PickObjControls
            item.Enable = bn
        Next

    End Sub

    ''' <summary>
    ''' Repeats the prompt until a click yields at least one entity or the prompt returns a status
    ''' other than 1.
    ''' </summary>
    Private Function OngoData(getPoint As MxDrawUiPrPoint, Optional layerNames As String = "") As MCAD_McUiPrStatus
        While (True)
            Dim status = getPoint.go()
            CadObj.MainForm.Focus()
            If (status = CType(1, MCAD_McUiPrStatus)) Then

                Dim pt = getPoint.value()
                Dim list1 As List(Of MxDrawEntity) = Nothing
                If (IsclickPick) Then

                    ' In click mode, a click with nothing highlighted just prompts again.
                    If (ActivityEntity Is Nothing) Then
                        Continue While
                    Else
                        list1 = New List(Of MxDrawEntity) From {ActivityEntity}
                    End If
                Else
                    ' In frame mode with no frame pending, a click on a highlighted entity picks
                    ' it directly, and a click on empty space becomes the first corner.
                    If (framePt Is Nothing) Then


                        If (ActivityEntity IsNot Nothing) Then

                            list1 = New List(Of MxDrawEntity) From {ActivityEntity}
                        Else
                            framePt = pt
                            Continue While
                        End If
                    Else
                        ' The second click closes the frame. MxBox orders the corners, so the
                        ' frame can be dragged in any direction.
                        Dim pbox As MxBox = New MxBox(New MxDrawPoint() {pt, framePt})

                        list1 = GetEntityOfRect(pbox.mMinPt, pbox.mMaxPt, layerNames, Nothing, True, False)
                        ' Cleared even when nothing was found, so the next click starts a new
                        ' frame.
                        framePt = Nothing

                    End If
                End If

                If (list1 Is Nothing OrElse list1.Count = 0) Then
                    Continue While
                End If
                ' Only a non-empty pick overwrites the stored result and click point.
                _EntityArr = list1.ToArray()
                _mxPt = pt
                Return status
            Else
                ' Any status other than 1 drops a half-made frame before returning.
                framePt = Nothing
                Return status
            End If

        End While
    End Function

    Protected Overrides Sub OnDynWorldDraw(e As _DMxDrawXEvents_DynWorldDrawEvent)
        Dim pDraw As MxDrawWorldDraw = e.pWorldDraw
        Dim cursorPt = ConstructPoint(e.dX, e.dY, 0)
        ' Hover tolerance of 6 view units, converted to document units so it stays constant on
        ' screen. The same value sizes the drawn pick square.
        Dim pickRange = CadObj.MxDraw.ViewLongToDocCoord(6)
        Dim list = GetEntityOfPoint(cursorPt, pickRange, LayerName, Nothing, False)
        If (list.Count > 0) Then
            ' OngoData reads this on the next click, so a click picks whatever was last
            ' highlighted.
            ActivityEntity = list(0)
            SetDynDrawColor(pDraw, Color.Yellow)
            Select Case True
                ' Custom entities are drawn as the curves rebuilt by GetArrayCurve rather than as
                ' themselves.
                Case TypeOf (list(0)) Is MxDrawCustomEntity
                    Dim cusEntity = DirectCast(list(0), MxDrawCustomEntity)
                    Dim plines = GetArrayCurve(cusEntity)
                    For Each pline In plines
                        pDraw.DrawEntity(pline)
                    Next
                Case Else
                    pDraw.DrawEntity(list(0))
            End Select

        Else
            ActivityEntity = Nothing
        End If
        SetDynDrawColor(pDraw, Color.White)
        ' Pick square with sides twice pickRange, centred on the cursor.
        Dim pbox As MxBox = New MxBox(cursorPt, pickRange)
        Dim pline1 As MxDrawPolyline = pbox.ToPolyline()
        pDraw.DrawEntity(pline1)
        If (framePt IsNot Nothing) Then

            ' Rubber-band rectangle from the first corner to the cursor.
            Dim pbox2 As MxBox = New MxBox(New MxDrawPoint() {cursorPt, framePt})
            SetDynDrawColor(pDraw, Color.White)


            Dim pline As MxDrawPolyline = pbox2.ToPolyline()
            If (pline Is Nothing) Then
                Return
            End If
            pDraw.DrawEntity(pline)


        End If


    End Sub

    ''' <summary>
    ''' Rebuilds a custom entity's outline from numbered properties. CurveCount gives n, and for
    ''' each i from 1 to n, CurveStartPt i, CurveStartBulge i and CurveEndPt i form a two-vertex
    ''' polyline with the bulge on its start. A count of 0 gives an empty list.
    ''' </summary>
    Public Shared Function GetArrayCurve(cusEntity As MxDrawCustomEntity) As List(Of MxDrawCurve)
        Dim num As Integer = cusEntity.GetLong("CurveCount")
        Dim curves As List(Of MxDrawCurve) = New List(Of MxDrawCurve)()

        For i As Integer = 1 To num
            Dim startPt As MxDrawPoint = cusEntity.GetPoint("CurveStartPt" & i)
            Dim bulge As Double = cusEntity.GetDouble("CurveStartBulge" & i)
            Dim endPt As MxDrawPoint = cusEntity.GetPoint("CurveEndPt" & i)
            Dim pline As MxDrawPolyline = New MxDrawPolyline()
            pline.AddVertexAt(startPt, bulge, -1, -1)
            pline.AddVertexAt(endPt, 0, -1, -1)
            curves.Add(pline)
        Next

        Return curves
    End Function
End Class
