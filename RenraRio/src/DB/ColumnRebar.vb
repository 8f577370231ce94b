' Holds one column's rebar record for XML persistence and converts its rebar lists to editable
' text and back. GetListZjName and GetListGjName group rebars by info text into choice lists plus
' a "+"-joined summary. UpDataZj and UpDataGj take an old and a new summary of that form and
' rewrite matching rebars pair by pair. UpEncryptionArea checks input against a configured regex
' before storing it, and IsCanPut rejects points near an existing longitudinal rebar. All methods
' work on the shared pRebarManage lists.
Imports RenraRio.Rebar

Namespace DB

    <System.Xml.Serialization.XmlRoot("ColumnRebar")>
    Public Class ColumnRebar

        <System.Xml.Serialization.XmlAttribute("StructureType")>
        <ComponentModel.DisplayName("StructureType")>
        Public Property StructureType As String

        <System.Xml.Serialization.XmlAttribute("pFullName")>
        <ComponentModel.DisplayName("全名称")>
        Public Property pFullName As String

        <ComponentModel.DisplayName("名称")>
        <System.Xml.Serialization.XmlAttribute("pName")>
        Public Property pName As String

        <ComponentModel.DisplayName("楼层")>
        <System.Xml.Serialization.XmlAttribute("pFloor")>
        Public Property pFloor As String

        <System.Xml.Serialization.XmlAttribute("RevitId")>
        <ComponentModel.DisplayName("RevitId")>
        Public Property RevitId As Integer

        <System.Xml.Serialization.XmlAttribute("x")>
        <ComponentModel.DisplayName("字体文本坐标点x")>
        Public Property x As Double

        <ComponentModel.DisplayName("字体文本坐标点y")>
        <System.Xml.Serialization.XmlAttribute("y")>
        Public Property y As Double

        ''' <summary>
        ''' Defaults to an empty string rather than Nothing, so XmlSerializer writes the attribute
        ''' instead of omitting it; the two handles below do the same.
        ''' </summary>
        <ComponentModel.DisplayName("纵筋信息字体Handle")>
        <System.Xml.Serialization.XmlAttribute("pZjStrHandle")>
        Public Property pZjStrHandle As String = ""

        <System.Xml.Serialization.XmlAttribute("pGjStrHandle")>
        <ComponentModel.DisplayName("箍筋信息字体Handle")>
        Public Property pGjStrHandle As String = ""

        <ComponentModel.DisplayName("核心区字体Handle")>
        <System.Xml.Serialization.XmlAttribute("pEncryptionAreaHandle")>
        Public Property pEncryptionAreaHandle As String = ""

        ''' <summary>
        ''' Created eagerly so the methods below can read its lists without a null check; on
        ''' deserialization it is filled from the RebarManage element.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("RebarManage", Type:=GetType(RenraRio.Rebar.RebarManage))>
        Public pRebarManage As New RebarManage

        ''' <summary>
        ''' Groups longitudinal rebars with identical info in first-seen order, skipping those with
        ''' isjj = 4; each group adds "2" plus its info to the result and "+count info" to zjStr.
        ''' isErr is only ever set to True, when a group's info is empty, so the caller must pass
        ''' False in.
        ''' </summary>
        Public Function GetListZjName(Optional ByRef isErr As Boolean = False, Optional ByRef zjStr As String = "") As List(Of String)

            Dim resValue As New List(Of String)
            Dim tmpListListZj As New List(Of List(Of LongitudinalRebar))
            For Each rebar As RenraRio.Rebar.LongitudinalRebar In pRebarManage.ListLongitudinalRebar

                If rebar.isjj = 4 Then
                    '箍筋
                Else
                    '纵筋
                    Dim isExpand = False

                    For Each item In tmpListListZj

                        If rebar.info = item(0).info Then
                            item.Add(rebar)
                            isExpand = True
                            Exit For
                        End If
                    Next
                    If isExpand = False Then
                        Dim newlist As New List(Of LongitudinalRebar)
                        newlist.Add(rebar)
                        tmpListListZj.Add(newlist)
                    End If
                End If

            Next
            For Each m In tmpListListZj
                If m(0).info = "" Then
                    isErr = True
                End If
                ' The integer 2 is concatenated as text, so info "AB" gives "2AB".
                Dim str As String = 2 & m(0).info
                resValue.Add(str)
                zjStr &= "+" & m.Count & m(0).info
            Next

            ' Mid from position 2 drops the leading "+", so four rebars with info A and eight with
            ' info B give "4A+8B", and no groups leave an empty string; a non-empty zjStr passed
            ' in loses its first character instead.
            zjStr = Mid(zjStr, 2)

            Dim listOther As New List(Of String)
            listOther.Add("-")
            listOther.Add("-X向-")
            listOther.Add("-Y向-")
            listOther.Add("-X向-Y向-")
            listOther.Add("-角筋-")
            For Each item In listOther
                If resValue.Contains(item) = False Then
                    resValue.Add(item)
                End If
            Next


            Return resValue
        End Function

        ''' <summary>
        ''' Same grouping as GetListZjName over every hooping rebar, but each entry is the bare info
        ''' and gjStr joins infos without counts, e.g. "A+B".
        ''' </summary>
        Public Function GetListGjName(Optional ByRef isErr As Boolean = False, Optional ByRef gjStr As String = "") As List(Of String)

            Dim resValue As New List(Of String)
            Dim tmpListListGj As New List(Of List(Of HoopingRebar))
            For Each hoopingRebar In pRebarManage.ListHoopingRebar

                Dim isExpand = False

                For Each item In tmpListListGj

                    If hoopingRebar.info = item(0).info Then
                        item.Add(hoopingRebar)
                        isExpand = True
                        Exit For
                    End If
                Next
                If isExpand = False Then
                    Dim newlist As New List(Of HoopingRebar)
                    newlist.Add(hoopingRebar)
                    tmpListListGj.Add(newlist)
                End If

            Next
            For Each m In tmpListListGj
                If m(0).info = "" Then
                    isErr = True
                End If
                resValue.Add(m(0).info)
                gjStr &= "+" & m(0).info
            Next
            gjStr = Mid(gjStr, 2)

            Dim listOther As New List(Of String)
            listOther.Add("柱长")
            listOther.Add("柱肢数")
            listOther.Add("CRB")
            listOther.Add("N15")


            For Each item In listOther
                If resValue.Contains(item) = False Then
                    resValue.Add(item)
                End If
            Next


            Return resValue
        End Function

        ''' <summary>
        ''' Each "+"-separated part of both strings is reduced to its first run of digits followed
        ''' by letters, so "12ab3" becomes "12ab" and a part with no such run becomes empty;
        ''' different part counts change nothing.
        ''' </summary>
        Public Sub UpDataZj(ByVal oldStr As String, ByVal newStr As String)

            Dim arOldStr() As String = oldStr.Split("+")
            Dim tmpListStrOld As New List(Of String)
            For iof = 0 To arOldStr.Length - 1
                Dim r As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(arOldStr(iof), "[0-9]+[a-zA-Z]+")
                tmpListStrOld.Add(r.Value)
            Next

            Dim arNewStr() As String = newStr.Split("+")
            Dim tmpListStrNew As New List(Of String)
            For iof = 0 To arNewStr.Length - 1
                Dim r As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(arNewStr(iof), "[0-9]+[a-zA-Z]+")
                tmpListStrNew.Add(r.Value)
            Next

            If tmpListStrOld.Count = tmpListStrNew.Count Then

                ' Pairs are applied in order, so a rebar renamed by one pair can be renamed again
                ' by a later pair; the info becomes the bare new token, and an empty old token
                ' matches every rebar whose info has no such run.
                For qfa = 0 To tmpListStrOld.Count - 1
                    For Each rebar As RenraRio.Rebar.LongitudinalRebar In pRebarManage.ListLongitudinalRebar

                        Dim r As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(rebar.info, "[0-9]+[a-zA-Z]+")
                        If r.Value = tmpListStrOld(qfa) Then
                            rebar.info = tmpListStrNew(qfa)
                        End If

                    Next
                Next

            End If


        End Sub

        ''' <summary>
        ''' Removes every "@" from both strings, splits on "+" and, when counts match, sets each
        ''' hooping rebar whose whole info equals an old part to the new part at the same position.
        ''' </summary>
        Public Sub UpDataGj(ByVal oldStr As String, ByVal newStr As String)
            oldStr = oldStr.Replace("@", "")
            newStr = newStr.Replace("@", "")
            Dim arOldStr() As String = oldStr.Split("+")
            Dim tmpListStrOld As New List(Of String)
            For iof = 0 To arOldStr.Length - 1
                tmpListStrOld.Add(arOldStr(iof))
            Next

            Dim arNewStr() As String = newStr.Split("+")
            Dim tmpListStrNew As New List(Of String)
            For iof = 0 To arNewStr.Length - 1
                tmpListStrNew.Add(arNewStr(iof))
            Next

            If tmpListStrOld.Count = tmpListStrNew.Count Then

                For qfa = 0 To tmpListStrOld.Count - 1
                    For Each rebar As RenraRio.Rebar.HoopingRebar In pRebarManage.ListHoopingRebar

                        If rebar.info = tmpListStrOld(qfa) Then
                            rebar.info = tmpListStrNew(qfa)
                        End If

                    Next
                Next

            End If


        End Sub

        ''' <summary>
        ''' Nothing or empty input is ignored. After upper-casing, each D becomes Φ and every Φ is
        ''' then removed, so "d8" ends as "8".
        ''' </summary>
        Public Sub UpEncryptionArea(ByVal newStr As String)
            If newStr Is Nothing OrElse newStr = "" Then
                Return
            End If
            newStr = newStr.ToUpper
            newStr = newStr.Replace("D", "Φ")
            newStr = newStr.Replace("Φ", "")
            ' The regex pattern and its error text come from the system rule fetched with key
            ' "1105".
            Dim objRule As AiFmSysDataConfig.RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("1105")
            Dim r As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(newStr, objRule.Value)
            ' Only the matched substring is stored; on failure a message box shows the rule's
            ' explanation and the previous value stays.
            If r.Success = True Then
                Me.pRebarManage.EncryptionArea = r.Value
            Else
                MsgBox(objRule.Explain, MsgBoxStyle.OkOnly, "输入错误")
            End If
        End Sub

        ''' <summary>
        ''' Returns False when the point is closer than 20 to the centre of any entry in
        ''' ListLongitudinalRebar, including those with isjj = 4, and True otherwise, also for an
        ''' empty list.
        ''' </summary>
        Public Function IsCanPut(pPoint As MxDrawXLib.MxDrawPoint) As Boolean

            For Each rebar As RenraRio.Rebar.LongitudinalRebar In pRebarManage.ListLongitudinalRebar
                Dim pt As New MxDrawXLib.MxDrawPointClass
                pt.x = rebar.centerPtDx
                pt.y = rebar.centerPtDy
                Dim len As Double = RaldaZa.MxBase.MxMath.GeometryMath.CalcDistance(pPoint, pt, False)
                If len < 20 Then
                    Return False
                End If
            Next

            Return True
        End Function
    End Class

End Namespace
