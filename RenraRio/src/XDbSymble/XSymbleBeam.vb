' Defines beam symbol types whose properties read and write a custom data store (mCus) keyed by gc
' constants, so a property grid can edit section size, span text, level offsets and rebar strings.
' The rebar setters uppercase and normalize the input, keep only the part matched by a pattern
' fetched from the system database, and show that pattern's explanation in a message box when
' nothing matches. Nothing or an empty string clears the stored rebar value. The abstract base
' holds the shared members. The concrete class adds classification, a concrete grade that falls
' back to the floor's beam grade, a combined level offset and a constructor that seeds the store.
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports FenreNexCommon
Imports FenreNexCommon.BasicDataType
Imports FenreNexCommon.BasicDataTypeEx
Imports RenraRio.DB
Imports RenraRio.Extend
Imports RenraRio.TypeConverterEx

Namespace XDbSymble
Public MustInherit Class XSymbleBaseBeam
Inherits XSymbleCurve

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The full name is composed from name, width, height and span text, all read back from the
    ''' store; the constructor saves it once under gc.FullName.
    ''' </summary>
    Protected Overrides Function GetFullName() As String
        Return TextUtil.CreateBeamName(Name, Width, Height, SpanStr)
    End Function

    <Category("尺寸")>
    <Sort.PropertyOrder(21)>
    <DisplayName("截面宽(mm)")>
    Public Property Width As Integer
        Get
            Return mCus.GetLong(gc.Width)
        End Get
        Set(value As Integer)
            ' A value rejected by IsInvalidIntValue is dropped silently, so the stored width stays
            ' and Commit is skipped.
            If IsInvalidIntValue(value) Then Return
            mCus.SetLong(gc.Width, value)
            ' Commit runs only after a size or span change; the rebar setters below write to the
            ' store without calling Commit.
            Commit()
        End Set
    End Property

    <Sort.PropertyOrder(22)>
    <DisplayName("截面高(mm)")>
    <Category("尺寸")>
    Public Property Height As Integer
        Get
            Return mCus.GetLong(gc.Height)
        End Get
        Set(value As Integer)
            If IsInvalidIntValue(value) Then Return
            mCus.SetLong(gc.Height, value)
            Commit()
        End Set
    End Property

    <Category("尺寸")>
    <DisplayName("跨数")>
    <Sort.PropertyOrder(23)>
    Public Property SpanStr As String
        Get
            Return mCus.GetString(gc.span)
        End Get
        Set(value As String)
            ' Setting the span to gc.DefaltSpan or to an empty string is ignored, so the previous
            ' span is kept rather than reset.
            If value = gc.DefaltSpan Then Return
            If value = "" Then Return
            mCus.SetString(gc.span, value)
            Commit()
        End Set
    End Property

    <Browsable(False)>
    Public Property StartLevelOffset As Double
        Get
            Dim tValue As Double
            GetDouble(gc.StartLevelOffset, tValue)
            Return tValue
        End Get
        Set(value As Double)
            ' Offsets are rounded to three decimals before storing, e.g. 0.12345 is stored as
            ' 0.123.
            value = Math.Round(value, 3)
            SetDouble(gc.StartLevelOffset, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property EndLevelOffset As Double
        Get
            Dim tValue As Double
            GetDouble(gc.EndLevelOffset, tValue)
            Return tValue
        End Get
        Set(value As Double)
            value = Math.Round(value, 3)
            SetDouble(gc.EndLevelOffset, value)
        End Set
    End Property

    <DisplayName("箍筋")>
    <Sort.PropertyOrder(31)>
    <Category("钢筋")>
    Public Property Hooppj As String
        Get
            ' The getter appends gc.Fgx, the stirrup leg count and gc.TyChar2 to the stored
            ' pattern; an empty stored pattern yields empty text with no leg count.
            If mCus.GetString(gc.pj) = "" Then Return ""
            Return mCus.GetString(gc.pj) & gc.Fgx & StirrupsNum & gc.TyChar2
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString(gc.pj, "")
                Return
            End If
            If value = "" Then
                mCus.SetString(gc.pj, "")
                Return
            End If
            value = value.ToUpper
            value = value.Replace(gc.Add21, gc.pageChar)
            Dim regexItem = m_DbM.SystemDb.GetRebarMatchItem(gc.BeamHoopRegex)
            Dim mstrule = gc.BeamHoopMstRegex
            ' The leg-count fragment is cut out of the input before the main pattern is applied,
            ' and its digits go to StirrupsNum.
            Dim tString = Regex.Match(value, mstrule)
            If tString.Success Then
                Dim legCountText = tString.Value
                value = value.Replace(legCountText, "")
                Dim tmpRegex = Regex.Match(legCountText, gc.NumRegex)
                If tmpRegex.Success Then
                    ' StirrupsNum replaces out-of-range counts with 2, so a parsed 8 is stored as
                    ' 2.
                    StirrupsNum = CInt(tmpRegex.Value)
                End If
            End If
            Dim tRegex = Regex.Match(value, regexItem.Value)
            If tRegex.Success Then
                mCus.SetString(gc.pj, tRegex.Value)
            Else
                ' On a failed match the stored pattern is unchanged, but the leg count may already
                ' have been updated above.
                MsgBox(regexItem.Explain, , gc.TipString)
            End If
        End Set
    End Property

    <Sort.PropertyOrder(32)>
    <Category("钢筋")>
    <DisplayName("上部通长筋")>
    Public Property JzUp As String
        Get
            Return mCus.GetString(gc.JzUp)
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString(gc.JzUp, "")
                Return
            End If
            If value = "" Then
                mCus.SetString(gc.JzUp, "")
                Return
            End If
            value = value.ToUpper
            Dim regexItem = m_DbM.SystemDb.GetRebarMatchItem(gc.JzUpRegex)
            m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(value)
            ' Only the matched substring is stored, so any text outside the pattern's match is
            ' dropped.
            Dim tRegex = Regex.Match(value, regexItem.Value)
            If tRegex.Success Then
                mCus.SetString(gc.JzUp, tRegex.Value)
            Else
                MsgBox(regexItem.Explain, , gc.TipString)
            End If
        End Set
    End Property

    <Sort.PropertyOrder(33)>
    <DisplayName("下部通长筋")>
    <Category("钢筋")>
    Public Property JzDown As String
        Get
            Return mCus.GetString(gc.JzDown)
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString(gc.JzDown, "")
                Return
            End If
            If value = "" Then
                mCus.SetString(gc.JzDown, "")
                Return
            End If
            value = value.ToUpper
            Dim regexItem = m_DbM.SystemDb.GetRebarMatchItem(gc.JzdownRegex)
            m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(value)
            Dim tRegex = Regex.Match(value, regexItem.Value)
            If tRegex.Success Then
                mCus.SetString(gc.JzDown, tRegex.Value)
            Else
                MsgBox(regexItem.Explain, , gc.TipString)
            End If
        End Set
    End Property

    <Category("钢筋")>
    <Sort.PropertyOrder(34)>
    <DisplayName("腰筋")>
    Public Property Sidesteel As String
        Get
            Return mCus.GetString(gc.SideR)
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString(gc.SideR, "")
                Return
            End If
            If value = "" Then
                mCus.SetString(gc.SideR, "")
                Return
            End If
            value = value.ToUpper
            value = value.Replace(gc.Add21, gc.pageChar)
            Dim regexItem = m_DbM.SystemDb.GetRebarMatchItem(gc.SteelRegex)
            m_DbM.SystemDb.RebarStringChange.RebarStringChangeSub(value)
            ' When the input has more than two characters, starts with gc.HAdd42 or gc.HAdd41 and
            ' has a digit second, gc.XChar is inserted after the first character; e.g. characters
            ' c,4,x become c & XChar & "4x".
            Dim mylist = value.ToArray.ToList
            If mylist.Count > 2 Then
                If CStr(mylist(0)) = gc.HAdd42 OrElse CStr(mylist(0)) = gc.HAdd41 Then
                    If IsNumeric(mylist(1)) Then
                        Dim a22 = CStr(mylist(0)) & gc.XChar
                        If mylist.Count > 1 Then
                            For i = 1 To mylist.Count - 1
                                a22 &= mylist(i)
                            Next
                            value = a22
                        End If
                    End If
                End If
            End If
            Dim tRegex = Regex.Match(value, regexItem.Value)
            If tRegex.Success Then
                mCus.SetString(gc.SideR, tRegex.Value)
            Else
                ' After a failed match, text containing gc.pageChar is retried with gc.HAdd42
                ' prefixed; if the retry also fails, the value is cleared without showing the
                ' explanation.
                If value.Contains(gc.pageChar) Then
                    value = gc.HAdd42 & value
                    tRegex = Regex.Match(value, regexItem.Value)
                    If tRegex.Success Then
                        mCus.SetString(gc.SideR, tRegex.Value)
                    Else
                        mCus.SetString(gc.SideR, "")
                    End If
                Else
                    MsgBox(regexItem.Explain, , gc.TipString)
                End If
            End If
        End Set
    End Property

    <Sort.PropertyOrder(35)>
    <Category("钢筋")>
    <DisplayName("箍筋肢数")>
    Public Property StirrupsNum As Integer
        Get
            Return mCus.GetLong(gc.StirrupsNum)
        End Get
        Set(value As Integer)
            ' Out-of-range counts are not clamped but reset, so both 1 and 7 become 2.
            If value < 2 OrElse value > 6 Then
                value = 2
            End If
            mCus.SetLong(gc.StirrupsNum, value)
        End Set
    End Property

    <Sort.PropertyOrder(36)>
    <Category("钢筋")>
    <DisplayName("拉筋")>
    Public Property Brace As String
        Get
            Dim tout = mCus.GetString(gc.Brace)
            ' With no stored tie bar but side bars present, a default is computed and returned
            ' without being stored.
            If tout = "" AndAlso Sidesteel <> "" Then
                Dim tmRegex = Regex.Match(Hooppj, gc.StirrupsNumRegex)
                Dim myJanaNum = 200
                If tmRegex.Success Then
                    ' The spacing found in Hooppj, minus gc.Fgx, is doubled, e.g. 100 gives 200;
                    ' with no match the default 200 is used.
                    myJanaNum = CInt(tmRegex.Value.Replace(gc.Fgx, "")) * 2
                End If
                ' Beams of gc.ComponentTypeName get the gc.Add1Char prefix up to 350 mm width and
                ' gc.Add2Char when wider; other component types always get gc.Add2Char.
                If ComponentType = gc.ComponentTypeName Then
                    If Width > 350 Then
                        Return gc.Add2Char & myJanaNum & gc.TyChar2
                    Else
                        Return gc.Add1Char & myJanaNum & gc.TyChar2
                    End If
                Else
                    Return gc.Add2Char & myJanaNum & gc.TyChar2
                End If
            Else
                Return tout

            End If
        End Get
        Set(value As String)
            If value Is Nothing Then
                mCus.SetString(gc.Brace, "")
                Return
            End If
            If value = "" Then
                mCus.SetString(gc.Brace, "")
                Return
            End If
            value = value.ToUpper
            value = value.Replace(gc.Add21, gc.pageChar)
            ' gc.Fgx and gc.TyChar2 are stripped before matching, the same separators the computed
            ' default in the getter is built with.
            value = value.Replace(gc.Fgx, "")
            value = value.Replace(gc.TyChar2, "")
            Dim regexItem = m_DbM.SystemDb.GetRebarMatchItem(gc.BeamBraceRegex)
            Dim tRegex = Regex.Match(value, regexItem.Value)
            If tRegex.Success Then
                mCus.SetString(gc.Brace, tRegex.Value)
            Else
                MsgBox(regexItem.Explain, , gc.TipString)
            End If
        End Set
    End Property

    Public Function GetSpanNum() As Integer
        ' The span count is parsed from SpanStr by RegexClass rather than stored separately.
        Return RegexClass.GetSpanNum(SpanStr)
    End Function

    Public Overrides Sub Refresh(Optional isRefreshOther As Boolean = False)
        ' The base refresh runs first. With isRefreshOther, every instance from GetInstances2 is
        ' cast to XInstanceBaseBeam and AsserRebar is run on it, so a non-beam instance would make
        ' CType throw InvalidCastException.
        MyBase.Refresh()
        If isRefreshOther = True Then
            Dim myInstanceList = GetInstances2()
            For Each item In myInstanceList
                Dim beam = CType(item, RenraRio.XDbInstance.XInstanceBaseBeam)
                beam.AsserRebar()
            Next
        End If
    End Sub

End Class
End Namespace
Namespace XDbSymble
Public Class XSymbleBeam
Inherits XSymbleBaseBeam

    <DisplayName("结构类别")>
    <Sort.PropertyOrder(11)>
    <TypeConverter(GetType(ComboListConverter))>
    <ComboList(New String() {"框架梁", "次梁", "连梁", "楼梯梁"})>
    <Category("构件属性")>
    <Browsable(True)>
    Public Overrides Property StructureType As String
        Get
            Return mCus.GetString(gc.StructureType)
        End Get
        Set(value As String)
            ' The value is stored without checking it; the combo list only limits what the grid
            ' offers to its four entries.
            mCus.SetString(gc.StructureType, value)
        End Set
    End Property

    <DisplayName("强度")>
    <Browsable(True)>
    <Sort.PropertyOrder(12)>
    <Category("构件属性")>
    <TypeConverter(GetType(ConcreteStrengthGradeConverter))>
    Public Overrides Property ConcreteStrengthGrade As String
        Get
            Dim myValue = mCus.GetString(gc.ConcreteStrengthGrade)
            ' A blank or whitespace grade falls back to the beam grade of the floor level found by
            ' FloorId, without storing it; if no level is found, the blank value is returned.
            If String.IsNullOrWhiteSpace(myValue) Then
                Dim t = m_DbM.FloorManager.GetFloorLevelByFloorId(FloorId)
                If t IsNot Nothing Then
                    myValue = t.BeamLevel
                End If
            End If
            Return myValue
        End Get
        Set(value As String)
            mCus.SetString(gc.ConcreteStrengthGrade, value)
        End Set
    End Property

    <DisplayName("标高偏移值(m)")>
    <Category("尺寸")>
    <Sort.PropertyOrder(24)>
    Public Property LevelOffset As Double
        Get
            ' Reading returns only the start offset, while writing sets both ends to the same
            ' rounded value, so differing end offsets are shown as the start one.
            Return StartLevelOffset
        End Get
        Set(value As Double)
            value = Math.Round(value, 3)
            StartLevelOffset = value
            EndLevelOffset = value
        End Set
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property ComponentTypeOutSide As String
        Get
            Return gc.ComponentTypeName
        End Get
    End Property

    Friend Sub New()
    End Sub

    Friend Sub New(cadobj As AxMxDrawXLib.AxMxDrawX, floor As Integer, name As String, width As Integer, height As Integer, span As String)
        ' The sizes are checked before Init, so an invalid width or height throws before anything
        ' is written to the store.
        IsInvalidIntValueThrowException(width, "width")
        IsInvalidIntValueThrowException(height, "height")
        MyBase.Init(cadobj)
        mCus.SetString(gc.name, name)
        mCus.SetLong(gc.Width, width)
        mCus.SetLong(gc.Height, height)
        mCus.SetString(gc.span, span)
        ' The full name is computed only after name, sizes and span are stored, because
        ' GetFullName reads them back from mCus.
        mCus.SetString(gc.FullName, GetFullName())
        mCus.SetLong(gc.FloorId, floor)
        mCus.SetString(gc.ComponentTypeStr, gc.ComponentTypeName)
    End Sub

    Public Overrides Function GetGuid() As Integer
        ' Returns a fixed number for this symbol type, the same for every object.
        Return 20006
    End Function

    Public Overrides Sub RecoverDefult()
        ' Restoring defaults clears only the two level offsets; sizes, span and rebar values are
        ' kept.
        StartLevelOffset = 0.0
        EndLevelOffset = 0.0
    End Sub

End Class
End Namespace
