''' <summary>
''' Asks about one duplicate at a time, always the first item of the list chosen by the last Init
''' call. A list is emptied by overwriting or skipping its items. Setting DialogResult on the last
''' item closes the modal dialog. Closing with the title bar sets nothing, so the remaining items
''' stay in the list.
''' </summary>
Public Class TableCoverProgress
    Dim GjType As String
    ''' <summary>
    ''' Counts the symbols created by overwriting since the last Init call. Skipped items are not
    ''' counted. Example: three duplicates, the first overwritten with Yes, then the box checked and
    ''' No pressed; the result is No and temLisCount is 1.
    ''' </summary>
    Public temLisCount As Integer
    ''' <summary>
    ''' Used only when columns are overwritten, where it is passed on to TableCurrency, so assign it
    ''' before the user can press Yes on a column list.
    ''' </summary>
    Public dicType As Dictionary(Of Integer, Integer)
    Dim lisHaveSameNameDLJC As List(Of RenraRio.DB.JCSymbol)
    Dim DLJCFloor As Integer
    ''' <summary>
    ''' Each pair's Value is passed as the second argument when the symbol is created; the list
    ''' holds no other location.
    ''' </summary>
    Dim lisHaveSameNamePole As List(Of KeyValuePair(Of RenraRio.DB.PoleSymbol, Integer))
    Dim lisHaveSameNameBeam As List(Of KeyValuePair(Of RenraRio.DB.BeamSymbol, Integer))
    Dim lisHaveSameNameWall As List(Of KeyValuePair(Of RenraRio.DB.WallSymbol, Integer))


    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    ''' <summary>
    ''' Every Init stores the caller's list by reference, so the caller's list shrinks as items are
    ''' handled. Each Init also replaces GjType and resets temLisCount. Only the list matching
    ''' GjType is ever read.
    ''' </summary>
    Public Sub InitDLJC(parm1 As List(Of RenraRio.DB.JCSymbol), parm2 As String, parm3 As Integer)
        lisHaveSameNameDLJC = parm1
        GjType = parm2
        DLJCFloor = parm3
        temLisCount = 0
    End Sub
    Public Sub InitPole(parm1 As List(Of KeyValuePair(Of RenraRio.DB.PoleSymbol, Integer)), parm2 As String)
        lisHaveSameNamePole = parm1
        GjType = parm2
        temLisCount = 0
    End Sub
    Public Sub InitBeam(parm1 As List(Of KeyValuePair(Of RenraRio.DB.BeamSymbol, Integer)), parm2 As String)
        lisHaveSameNameBeam = parm1
        GjType = parm2
        temLisCount = 0
    End Sub
    Public Sub InitWall(parm1 As List(Of KeyValuePair(Of RenraRio.DB.WallSymbol, Integer)), parm2 As String)
        lisHaveSameNameWall = parm1
        GjType = parm2
        temLisCount = 0
    End Sub
    Dim lisHaveSameNameMCD As List(Of RenraRio.DB.DoorWindowHoleSymbol)
    Dim listF As List(Of Integer)
    ''' <summary>
    ''' parm3 holds the values passed one by one to each door or window creation, so one opening may
    ''' produce several symbols.
    ''' </summary>
    Public Sub InitMCD(parm1 As List(Of RenraRio.DB.DoorWindowHoleSymbol), parm2 As String, parm3 As List(Of Integer))
        lisHaveSameNameMCD = parm1
        GjType = parm2
        temLisCount = 0
        listF = parm3
    End Sub

    ''' <summary>
    ''' The button routes by GjType. A value other than the five names listed here does nothing and
    ''' never closes the dialog.
    ''' </summary>
    Private Sub SpbTrue_Click(sender As Object, e As EventArgs) Handles SpbTrue.Click
        If GjType = "独立基础" Then
            SureDLJC()
        ElseIf GjType = "柱" Then
            SurePole()
        ElseIf GjType = "梁" Then
            SureBeam()
        ElseIf GjType = "墙" Then
            SureWall()
        ElseIf GjType = "门窗洞口" Then
            SureMCD()
        End If

    End Sub

    ''' <summary>
    ''' Skipping uses the same routing and the same checkbox rule as overwriting, only without
    ''' creating anything.
    ''' </summary>
    Private Sub SpbCancle_Click(sender As Object, e As EventArgs) Handles SpbCancle.Click
        If GjType = "独立基础" Then
            CancleDLJC()
        ElseIf GjType = "柱" Then
            CanclePole()
        ElseIf GjType = "梁" Then
            CancleBeam()
        ElseIf GjType = "墙" Then
            CancleWall()
        ElseIf GjType = "门窗洞口" Then
            CancleMCD()
        End If

    End Sub
    ''' <summary>
    ''' Overwrites the current foundation, or every remaining one when the box is checked. The box
    ''' is read on each click, so checking it part way through applies the choice to the item shown
    ''' and all after it.
    ''' </summary>
    Private Sub SureDLJC()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameDLJC.Count <> 0
                Dim jcs As RenraRio.DB.JCSymbol = lisHaveSameNameDLJC(I)
                If jcs.Type = "IFFirst" Then
                    Dim IF1 As RenraRio.XDbSymble.XSymbleIFFirst = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFFirst(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, True)
                    temLisCount += 1
                    '调整标高
                    If jcs.TopElevation <> Double.MaxValue Then
                        ' Double.MaxValue marks an elevation as absent. The top elevation wins
                        ' when both are set. When neither is set, SetTopLevel is not called.
                        IF1.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IF1.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IF1.zxdj = jcs.zxdj
                    IF1.hxdj = jcs.hxdj
                    IF1.jdhxmj = jcs.jdhxmj
                    IF1.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFSecond" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFSecond = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFSecond(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj


                ElseIf jcs.Type = "IFSlope" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFSlope = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFSlope(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFInvertedPrism" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFInvertedPrism = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFInvertedPrism(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFThired" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFThired = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFThired(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, jcs.WidthA3, jcs.HeightB3, jcs.ThicknessH3, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj
                End If

                ' A Type matching none of the five names is removed here without creating a symbol
                ' and without raising temLisCount.
                lisHaveSameNameDLJC.Remove(jcs)
            End While
        Else
            ' The loop body runs at most once and handles only the first item. This branch must
            ' build the same objects as the checked branch above, so keep the two in step.
            For Each jcs In lisHaveSameNameDLJC
                If jcs.Type = "IFFirst" Then
                    Dim IF1 As RenraRio.XDbSymble.XSymbleIFFirst = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFFirst(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IF1.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IF1.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IF1.zxdj = jcs.zxdj
                    IF1.hxdj = jcs.hxdj
                    IF1.jdhxmj = jcs.jdhxmj
                    IF1.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFSecond" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFSecond = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFSecond(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj


                ElseIf jcs.Type = "IFSlope" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFSlope = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFSlope(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFInvertedPrism" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFInvertedPrism = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFInvertedPrism(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj

                ElseIf jcs.Type = "IFThired" Then
                    Dim IFS As RenraRio.XDbSymble.XSymbleIFThired = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleIFThired(jcs.Name, DLJCFloor, jcs.WidthA1, jcs.HeightB1, jcs.ThicknessH1, jcs.WidthA2, jcs.HeightB2, jcs.ThicknessH2, jcs.WidthA3, jcs.HeightB3, jcs.ThicknessH3, True)
                    temLisCount += 1
                    If jcs.TopElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(True, jcs.TopElevation)
                    ElseIf jcs.BaseElevation <> Double.MaxValue Then
                        IFS.SetTopLevel(False, jcs.BaseElevation)
                    End If
                    IFS.zxdj = jcs.zxdj
                    IFS.hxdj = jcs.hxdj
                    IFS.jdhxmj = jcs.jdhxmj
                    IFS.jdzxmj = jcs.jdzxmj
                End If

                ' The list changes here, so the Exit For below is what keeps the loop from
                ' fetching the next item of a changed list, which would throw.
                lisHaveSameNameDLJC.Remove(jcs)
                If lisHaveSameNameDLJC.Count <> 0 Then
                    ' The label moves on to the next duplicate. When none is left, it is not
                    ' updated, because the dialog is about to close.
                    Label1.Text = "名称为" + lisHaveSameNameDLJC.Item(0).Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        ' Setting DialogResult closes the modal dialog only once nothing is left. Until then it
        ' stays open for the next item.
        If lisHaveSameNameDLJC.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
        End If
    End Sub
    Private Sub CancleDLJC()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameDLJC.Count <> 0
                ' With the box checked, every remaining foundation is dropped without creating
                ' anything.
                lisHaveSameNameDLJC.Remove(lisHaveSameNameDLJC.Item(I))
            End While
        Else
            For Each jcs In lisHaveSameNameDLJC
                lisHaveSameNameDLJC.Remove(jcs)
                If lisHaveSameNameDLJC.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameDLJC.Item(0).Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        ' The result reflects only the last button pressed, not whether anything was overwritten
        ' earlier in the same session.
        If lisHaveSameNameDLJC.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub

    Private Sub SurePole()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNamePole.Count <> 0
                Dim jcs As KeyValuePair(Of RenraRio.DB.PoleSymbol, Integer) = lisHaveSameNamePole(I)
                '判断是否异形柱并创建
                If jcs.Key.IsCirclePole = True Then
                    Dim CC As RenraRio.XDbSymble.XSymbleColunmCircle = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleCircleColunm(jcs.Key.Name, jcs.Value, jcs.Key.SectionSize, True)
                    ' The rebar is built from the imported column and dicType right after the
                    ' symbol is created, for circular and rectangular columns alike.
                    TableCurrency.CreateCircleRebar(jcs.Key, dicType, CC)
                Else
                    Dim CC As RenraRio.XDbSymble.XSymbleColunmRect = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleRectColunm(jcs.Key.Name, jcs.Value, jcs.Key.Width, jcs.Key.Height, True)
                    TableCurrency.CreateRectRebar(jcs.Key, dicType, CC)
                End If

                ' One count per column, whichever shape was created.
                temLisCount += 1
                lisHaveSameNamePole.Remove(jcs)
            End While
        Else
            For Each jcs In lisHaveSameNamePole

                '判断是否异形柱并创建
                If jcs.Key.IsCirclePole = True Then
                    Dim CC As RenraRio.XDbSymble.XSymbleColunmCircle = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleCircleColunm(jcs.Key.Name, jcs.Value, jcs.Key.SectionSize, True)
                    TableCurrency.CreateCircleRebar(jcs.Key, dicType, CC)
                Else
                    Dim CC As RenraRio.XDbSymble.XSymbleColunmRect = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleRectColunm(jcs.Key.Name, jcs.Value, jcs.Key.Width, jcs.Key.Height, True)
                    TableCurrency.CreateRectRebar(jcs.Key, dicType, CC)
                End If

                temLisCount += 1
                lisHaveSameNamePole.Remove(jcs)
                If lisHaveSameNamePole.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNamePole.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If

        If lisHaveSameNamePole.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
        End If
    End Sub

    Private Sub CanclePole()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNamePole.Count <> 0
                lisHaveSameNamePole.Remove(lisHaveSameNamePole.Item(I))
            End While
        Else
            For Each jcs In lisHaveSameNamePole
                lisHaveSameNamePole.Remove(jcs)
                If lisHaveSameNamePole.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNamePole.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNamePole.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub

    Private Sub SureBeam()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameBeam.Count <> 0
                Dim jcs As KeyValuePair(Of RenraRio.DB.BeamSymbol, Integer) = lisHaveSameNameBeam(I)
                ' The span text is taken from the beam name before the symbol is created, then
                ' stored on it below.
                Dim beamSpanStr As String = TableCurrency.MatchSpanStr(jcs.Key.Name)
                Dim BB As RenraRio.XDbSymble.XSymbleBeam = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleBeam(jcs.Key.Name, jcs.Value, jcs.Key.Width, jcs.Key.Height, "L", True)
                ' Every overwritten beam gets 2 stirrups, whatever was imported.
                BB.StirrupsNum = 2
                BB.Hooppj = jcs.Key.Hooppj
                BB.JzUp = jcs.Key.JzUp
                BB.JzDown = jcs.Key.JzDown
                BB.Sidesteel = jcs.Key.Sidesteel
                BB.Brace = jcs.Key.Brace
                BB.SpanStr = beamSpanStr
                ' A non-numeric relative elevation leaves both offsets as the creation call set
                ' them. A numeric one is applied to both ends alike, so the beam stays level; for
                ' example, "-0.05" gives -0.05 at start and end.
                If IsNumeric(jcs.Key.RelativeElevation) Then
                    BB.StartLevelOffset = CDbl(jcs.Key.RelativeElevation)
                    BB.EndLevelOffset = CDbl(jcs.Key.RelativeElevation)
                End If
                temLisCount += 1
                lisHaveSameNameBeam.Remove(jcs)
            End While
        Else
            For Each jcs In lisHaveSameNameBeam
                Dim beamSpanStr As String = TableCurrency.MatchSpanStr(jcs.Key.Name)
                Dim BB As RenraRio.XDbSymble.XSymbleBeam = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleBeam(jcs.Key.Name, jcs.Value, jcs.Key.Width, jcs.Key.Height, "L", True)
                BB.StirrupsNum = 2
                BB.Hooppj = jcs.Key.Hooppj
                BB.JzUp = jcs.Key.JzUp
                BB.JzDown = jcs.Key.JzDown
                BB.Sidesteel = jcs.Key.Sidesteel
                BB.Brace = jcs.Key.Brace
                BB.SpanStr = beamSpanStr
                If IsNumeric(jcs.Key.RelativeElevation) Then
                    BB.StartLevelOffset = CDbl(jcs.Key.RelativeElevation)
                    BB.EndLevelOffset = CDbl(jcs.Key.RelativeElevation)
                End If
                temLisCount += 1
                lisHaveSameNameBeam.Remove(jcs)
                If lisHaveSameNameBeam.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameBeam.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameBeam.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
        End If
    End Sub

    Private Sub CancleBeam()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameBeam.Count <> 0
                lisHaveSameNameBeam.Remove(lisHaveSameNameBeam.Item(I))
            End While
        Else
            For Each jcs In lisHaveSameNameBeam
                lisHaveSameNameBeam.Remove(jcs)
                If lisHaveSameNameBeam.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameBeam.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameBeam.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub

    Private Sub SureWall()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameWall.Count <> 0
                Dim jcs As KeyValuePair(Of RenraRio.DB.WallSymbol, Integer) = lisHaveSameNameWall(I)
                ' The imported HGJ, VGJ and Brace values are copied onto spfb, czfb and qtljj in
                ' that order.
                Dim WW As RenraRio.XDbSymble.XSymbleCoreWall = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleCoreWall(jcs.Key.Name, jcs.Value, jcs.Key.Width, True)
                WW.spfb = jcs.Key.HGJ
                WW.czfb = jcs.Key.VGJ
                WW.qtljj = jcs.Key.Brace
                temLisCount += 1
                lisHaveSameNameWall.Remove(jcs)
            End While
        Else
            For Each jcs In lisHaveSameNameWall
                Dim WW As RenraRio.XDbSymble.XSymbleCoreWall = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleCoreWall(jcs.Key.Name, jcs.Value, jcs.Key.Width, True)
                WW.spfb = jcs.Key.HGJ
                WW.czfb = jcs.Key.VGJ
                WW.qtljj = jcs.Key.Brace
                temLisCount += 1
                lisHaveSameNameWall.Remove(jcs)
                If lisHaveSameNameWall.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameWall.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameWall.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
        End If
    End Sub

    Private Sub CancleWall()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameWall.Count <> 0
                lisHaveSameNameWall.Remove(lisHaveSameNameWall.Item(I))
            End While
        Else
            For Each jcs In lisHaveSameNameWall
                lisHaveSameNameWall.Remove(jcs)
                If lisHaveSameNameWall.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameWall.Item(0).Key.Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameWall.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub
    Private Sub SureMCD()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameMCD.Count <> 0
                Dim strHoleMW As RenraRio.DB.DoorWindowHoleSymbol = lisHaveSameNameMCD(I)
                If strHoleMW.Type = "门" Then
                    ' One door is created for each value in listF. An empty listF creates none,
                    ' yet the opening is still counted below.
                    For Each auiXX As Integer In listF
                        Dim strHole As RenraRio.XDbSymble.XSymbleDoorWindowHole = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleDoor(strHoleMW.Name, strHoleMW.Width, strHoleMW.Height, auiXX, True)
                        strHole.McType = strHoleMW.McType
                        strHole.WindowHeight = strHoleMW.HeightC
                    Next
                    ' Counts the opening once, not once per created copy. With three values in
                    ' listF, three doors are made and temLisCount rises by 1.
                    temLisCount += 1
                ElseIf strHoleMW.Type = "窗" Then
                    For Each auiXX As Integer In listF
                        Dim strHole As RenraRio.XDbSymble.XSymbleDoorWindowHole = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleWindow(strHoleMW.Name, strHoleMW.Width, strHoleMW.Height, auiXX, True)
                        strHole.McType = strHoleMW.McType
                        strHole.WindowHeight = strHoleMW.HeightC
                    Next
                    temLisCount += 1
                End If
                ' An opening whose Type is neither door nor window is dropped here uncounted and
                ' with nothing created.
                lisHaveSameNameMCD.Remove(strHoleMW)
            End While
        Else
            For Each strHoleMW In lisHaveSameNameMCD
                If strHoleMW.Type = "门" Then
                    For Each auiXX As Integer In listF
                        Dim strHole As RenraRio.XDbSymble.XSymbleDoorWindowHole = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleDoor(strHoleMW.Name, strHoleMW.Width, strHoleMW.Height, auiXX, True)
                        strHole.McType = strHoleMW.McType
                        strHole.WindowHeight = strHoleMW.HeightC
                    Next
                    temLisCount += 1
                ElseIf strHoleMW.Type = "窗" Then
                    For Each auiXX As Integer In listF
                        Dim strHole As RenraRio.XDbSymble.XSymbleDoorWindowHole = CxDrawingManage.ManageDeclare.projDBManage.MxDraw.CreateXSymbleWindow(strHoleMW.Name, strHoleMW.Width, strHoleMW.Height, auiXX, True)
                        strHole.McType = strHoleMW.McType
                        strHole.WindowHeight = strHoleMW.HeightC
                    Next
                    temLisCount += 1
                End If

                lisHaveSameNameMCD.Remove(strHoleMW)
                If lisHaveSameNameMCD.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameMCD.Item(0).Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameMCD.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Yes
        End If
    End Sub

    Private Sub CancleMCD()
        If CheckBox1.Checked = True Then
            Dim I As Integer = 0
            While lisHaveSameNameMCD.Count <> 0
                lisHaveSameNameMCD.Remove(lisHaveSameNameMCD.Item(I))
            End While
        Else
            For Each strHoleMW In lisHaveSameNameMCD
                lisHaveSameNameMCD.Remove(strHoleMW)
                If lisHaveSameNameMCD.Count <> 0 Then
                    Label1.Text = "名称为" + lisHaveSameNameMCD.Item(0).Name + "的构件已存在"
                End If
                Exit For
            Next
        End If
        If lisHaveSameNameMCD.Count = 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If

    End Sub

End Class
