' Backs the base-beam rebar table grid. The nested BDSpanRebarData properties send Brace, Hooppj
' and stirrup-count edits to one of two places: the XSymbleBaseBeam of mXInstanceBaseBeam when
' isBaseBeam is set, or mSpan otherwise. Three button commands act on the drawing. PickUpClass
' copies a picked text entity into the focused grid cell, then reasserts the beam, redraws and
' raises RebarTableValueChanged. SignBaseBeam and NoSignBaseBeam turn beam colouring on or off,
' first for the current selection and then for repeated picks until the user exits. Each command
' takes its button in inObjs(1) and shades it while it runs.
Imports MxDrawXLib
Imports RenraRio
Imports BelneVia
Imports CxFmCommon.PublicFunction
Imports DevExpress.XtraTreeList
Imports RenraRio.XDbSymble
Imports RenraRio.XDbInstance
Imports CxFmFunctionLib.MathBase
Imports CxFmFunctionLib

Namespace CxFmLib
Partial Public Class BaseBeamRebarTable
    Inherits System.Windows.Forms.UserControl


    Partial Public Class BDSpanRebarData


        ''' <summary>
        ''' Empty input clears Brace on the target that isBaseBeam selects. Other input is stored
        ''' only when CustomRebarFun.matchRebarValue accepts it with "Z", and then the tempStr from
        ''' that call is what gets stored; rejected text leaves the old value in place.
        ''' </summary>
        Public Property mBrace As String
            Set(ByVal value As String)
                If value = "" Then
                    If isBaseBeam Then
                        CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Brace = ""
                    Else
                        mSpan.Brace = ""
                    End If
                    ' Returning here keeps the empty string away from matchRebarValue.
                    Return
                End If
                Dim tempStr As String = ""
                If CustomRebarFun.matchRebarValue("Z", value, True, tempStr, 0, False) = True Then
                    If isBaseBeam Then
                        CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Brace = tempStr
                    Else
                        mSpan.Brace = tempStr
                    End If
                End If
            End Set
            Get
                ' Reads from the same target the setter writes to, so the value shown follows
                ' isBaseBeam.
                If isBaseBeam Then
                    Return CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Brace
                Else
                    Return mSpan.Brace
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same scheme as mBrace but matched with "e". This value also decides whether mStirrupsNum
        ''' shows anything.
        ''' </summary>
        Public Property mHooppj As String
            Set(ByVal value As String)
                If value = "" Then
                    If isBaseBeam Then
                        CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Hooppj = ""
                    Else
                        mSpan.Hooppj = ""
                    End If
                    Return
                End If
                Dim tempStr As String = ""
                If CustomRebarFun.matchRebarValue("e", value, True, tempStr, 0, False) = True Then
                    If isBaseBeam Then
                        CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Hooppj = tempStr
                    Else
                        mSpan.Hooppj = tempStr
                    End If
                End If
            End Set
            Get
                If isBaseBeam Then
                    Return CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Hooppj
                Else
                    Return mSpan.Hooppj
                End If
            End Get
        End Property

        Public Property mStirrupsNum As String
            Set(ByVal value As String)

                ' Only numeric text is accepted; anything else, including "", is ignored and the
                ' previous count stays.
                If IsNumeric(value) = False Then
                    Return
                End If

                ' CInt rounds before the minimum check, so "1.9" becomes 2 and is stored, while
                ' "1.4" becomes 1 and is dropped.
                Dim Num As Integer = CInt(value)
                If Num < 2 Then
                    Return
                End If

                If isBaseBeam Then
                    CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).StirrupsNum = Num
                Else
                    mSpan.StirrupsNum = Num
                End If
            End Set
            Get
                If isBaseBeam Then
                    ' The count is shown only when hoop spacing is set; with Hooppj empty this
                    ' returns "" even though StirrupsNum still holds a number.
                    If CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).Hooppj = "" Then
                        Return ""
                    End If
                    Return CStr(CType(mXInstanceBaseBeam.GetXSymble, XSymbleBaseBeam).StirrupsNum)
                Else
                    If mSpan.Hooppj = "" Then
                        Return ""
                    End If
                    Return CStr(mSpan.StirrupsNum)
                End If
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Fills the focused cell of the table passed in inObjs(0) from one pick in the drawing.
    ''' </summary>
    Private Class PickUpClass
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())

            Dim btInsert As DevExpress.XtraEditors.SimpleButton = CType(inObjs(1), DevExpress.XtraEditors.SimpleButton)
            btInsert.Appearance.BackColor = Color.LightSteelBlue

            Dim mRebarTable As BaseBeamRebarTable = CType(inObjs(0), BaseBeamRebarTable)
            ' Clearing the current selection first means only the entity picked below is read.
            m_DbM.CptCadObj.ClearCurrentSelect()


            Dim pSel As MxDrawSelectionSet = New MxDrawSelectionSetClass()
            pSel.Select(CType(8, MCAD_McSelect), Nothing, Nothing, Nothing)

            ' Nothing was picked, so the button is restored and the grid is left untouched.
            If pSel.Count() = 0 Then
                btInsert.Appearance.BackColor = Color.FromArgb(0, 0, 0, 0)
                Return
            End If


            Dim strObj As String = ""
            ' Only the first text entity in the selection is used. If there is none, strObj stays
            ' "" and that empty string is written to the focused field; for mHooppj this takes its
            ' clearing branch.
            For index = 0 To pSel.Count() - 1
                Dim pEnt = pSel.Item(index)
                If TypeOf (pEnt) Is MxDrawText Then
                    strObj = CType(pSel.Item(index), IMxDrawText).TextString
                    Exit For
                End If
            Next


            ' The focused row object is cast directly to BDSpanRebarData.
            Dim obj As Object = mRebarTable.BandedGridView1.GetRow(mRebarTable.BandedGridView1.FocusedRowHandle)

            Dim CenterData As BDSpanRebarData = CType(obj, BDSpanRebarData)
            ' Only these nine columns take picked text. Other columns, such as mBrace or
            ' mStirrupsNum, are left unchanged, though the steps below still run.
            Select Case mRebarTable.BandedGridView1.FocusedColumn.FieldName
                Case "mJzUp"
                    CenterData.mJzUp = strObj
                Case "mLeftRebar"
                    CenterData.mLeftRebar = strObj
                Case "mCenterRebar"
                    CenterData.mCenterRebar = strObj
                Case "mRightRebar"
                    CenterData.mRightRebar = strObj
                Case "mJzDown"
                    CenterData.mJzDown = strObj
                Case "mDownRebar"
                    CenterData.mDownRebar = strObj
                Case "mJzSide"
                    CenterData.mJzSide = strObj
                Case "mSideRebar"
                    CenterData.mSideRebar = strObj
                Case "mHooppj"
                    CenterData.mHooppj = strObj
            End Select


            ' The properties write straight into the beam or span model, so the grid must re-read
            ' its rows to show the new value.
            mRebarTable.BandedGridView1.RefreshData()


            ' Without a beam instance the change stays in the table data: no reassert, redraw or
            ' change event follows.
            If mRebarTable.mXInstanceBaseBeam Is Nothing Then
                btInsert.Appearance.BackColor = Color.FromArgb(0, 0, 0, 0)
                Return
            End If


            ' AsserMe runs before UpdateDisplay so the redraw reflects the new values. Lookup
            ' attributes are refreshed and listeners notified only after that.
            mRebarTable.mXInstanceBaseBeam.AsserMe()

            m_DbM.CptCadObj.UpdateDisplay()

            RenraRio.DbUpdateUtil.RefreshLookUpAttr()

            m_DbM.RaiseRebarTableValueChanged(Me, New RenraRio.CxEvent.RebarTableValueChangedArgs)

            btInsert.Appearance.BackColor = Color.FromArgb(0, 0, 0, 0)
        End Sub
    End Class

    ''' <summary>
    ''' Marks base beams by enabling UseColor and giving their entities a fixed light colour.
    ''' </summary>
    Private Class SignBaseBeam
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())

            Dim btInsert As DevExpress.XtraEditors.SimpleButton = CType(inObjs(1), DevExpress.XtraEditors.SimpleButton)

            btInsert.Appearance.BackColor = Color.LightSteelBlue

            ' One colour object is created and assigned to every entity this command colours.
            Dim mColor As MxDrawMcCmColor = New MxDrawMcCmColorClass()
            mColor.SetRGB(187, 255, 255)

            ' Makes the drawing control current before any selection set is built from it.
            m_DbM.CptCadObj.MakeCurrentOcx()


            Dim pSel As MxDrawSelectionSet = New MxDrawSelectionSetClass()
            ' Beams already selected when the command starts are coloured at once, without a
            ' prompt.
            pSel.CurrentSelect(Nothing)
            If pSel.Count() <> 0 Then
                For counter = 0 To pSel.Count() - 1
                    Dim pEnt = pSel.Item(counter)
                    ' Entities that do not resolve to an XInstanceBaseBeam are skipped.
                    Dim XDbInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEnt)
                    If XDbInstance IsNot Nothing Then
                        If TypeOf (XDbInstance) Is XInstanceBaseBeam Then
                            Dim BaseBeam = CType(XDbInstance, XInstanceBaseBeam)
                            BaseBeam.UseColor = True
                            CType(pEnt, IMxDrawEntity).TrueColor = mColor
                            ' Refresh runs after both UseColor and TrueColor are set so the beam
                            ' redraws with them.
                            BaseBeam.Refresh(False)
                        End If
                    End If
                Next
            End If

            ' The loop ends only through one of the exit states below; an empty pick just prompts
            ' again.
            While (True)
                m_DbM.CptCadObj.ClearCurrentSelect()

                ' Prompts with selection value 29. The exit check follows this call so that a pick
                ' ended by ESC or cancel colours nothing.
                Call pSel.Select(CType(29, MCAD_McSelect), Nothing, Nothing, Nothing)

                Dim state As RaldaZa.MxBase.MxExitState
                state = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                If state = RaldaZa.MxBase.MxExitState.ESCEnter Or state = RaldaZa.MxBase.MxExitState.CloseACADEnter Or state = RaldaZa.MxBase.MxExitState.CancelEnter Or state = RaldaZa.MxBase.MxExitState.ErrorEnter Then
                    btInsert.Appearance.BackColor = Color.FromArgb(0, 0, 0, 0)
                    Return
                End If

                If pSel.Count() = 0 Then Continue While

                For counter = 0 To pSel.Count() - 1
                    Dim pEnt = pSel.Item(counter)
                    Dim XDbInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEnt)
                    If XDbInstance IsNot Nothing Then
                        If TypeOf (XDbInstance) Is XInstanceBaseBeam Then
                            Dim BaseBeam = CType(XDbInstance, XInstanceBaseBeam)
                            BaseBeam.UseColor = True
                            CType(pEnt, IMxDrawEntity).TrueColor = mColor
                            BaseBeam.Refresh(False)
                        End If
                    End If
                Next

            End While
        End Sub
    End Class

    ''' <summary>
    ''' Reverses SignBaseBeam by turning UseColor off on picked beams.
    ''' </summary>
    Private Class NoSignBaseBeam
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs As Object())

            Dim btInsert As DevExpress.XtraEditors.SimpleButton = CType(inObjs(1), DevExpress.XtraEditors.SimpleButton)
            btInsert.Appearance.BackColor = Color.LightSteelBlue

            m_DbM.CptCadObj.MakeCurrentOcx()


            Dim pSel As MxDrawSelectionSet = New MxDrawSelectionSetClass()
            pSel.CurrentSelect(Nothing)
            If pSel.Count() <> 0 Then
                For counter = 0 To pSel.Count() - 1
                    Dim pEnt = pSel.Item(counter)
                    Dim XDbInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEnt)
                    If XDbInstance IsNot Nothing Then
                        If TypeOf (XDbInstance) Is XInstanceBaseBeam Then
                            Dim BaseBeam = CType(XDbInstance, XInstanceBaseBeam)
                            ' Beams that are not coloured are skipped, so SetErrStr and Refresh
                            ' run only for beams that actually change.
                            If BaseBeam.UseColor = False Then
                                Continue For
                            End If
                            BaseBeam.UseColor = False
                            BaseBeam.SetErrStr(True)
                            BaseBeam.Refresh(False)
                        End If
                    End If
                Next
            End If

            ' Same prompt-and-exit loop as SignBaseBeam, applying the uncolour step to each pick.
            While (True)
                m_DbM.CptCadObj.ClearCurrentSelect()
                Call pSel.Select(CType(29, MCAD_McSelect), Nothing, Nothing, Nothing)

                Dim state As RaldaZa.MxBase.MxExitState
                state = RaldaZa.MxBase.MxCustomMethod.GetExitCommandState(m_DbM.CptCadObj)
                If state = RaldaZa.MxBase.MxExitState.ESCEnter Or state = RaldaZa.MxBase.MxExitState.CloseACADEnter Or state = RaldaZa.MxBase.MxExitState.CancelEnter Or state = RaldaZa.MxBase.MxExitState.ErrorEnter Then
                    btInsert.Appearance.BackColor = Color.FromArgb(0, 0, 0, 0)
                    Return
                End If

                If pSel.Count() = 0 Then Continue While

                For counter = 0 To pSel.Count() - 1
                    Dim pEnt = pSel.Item(counter)
                    Dim XDbInstance = RenraRio.XElementCreate.CreateAttrBase(m_DbM.CptCadObj, pEnt)
                    If XDbInstance IsNot Nothing Then
                        If TypeOf (XDbInstance) Is XInstanceBaseBeam Then
                            Dim BaseBeam = CType(XDbInstance, XInstanceBaseBeam)
                            If BaseBeam.UseColor = False Then
                                Continue For
                            End If
                            BaseBeam.UseColor = False
                            BaseBeam.SetErrStr(True)
                            BaseBeam.Refresh(False)
                        End If
                    End If
                Next

            End While

        End Sub
    End Class


    ''' <summary>
    ''' Pairs a drawing entity with its base-beam instance; both start as Nothing until filled in.
    ''' </summary>
    Private Class CheckData
        Public pEntity As MxDrawXLib.MxDrawEntity
        Public pXInstanceBaseBeam As XDbInstance.XInstanceBaseBeam
        Public Sub New()
            pEntity = Nothing
            pXInstanceBaseBeam = Nothing
        End Sub
    End Class

    Partial Private Class CheckZZ
        Inherits BelneVia.Command.ExcuteSingleSubCmdBase
        ''' <summary>
        ''' Passes parentExcute and False to the base command, like the other commands here.
        ''' </summary>
        Public Sub New(ByVal parentExcute As BelneVia.Command.IExcuteCommand)
            MyBase.New(parentExcute, False)
        End Sub

    End Class

End Class
End Namespace
