' Defines a concrete-wall legend entity. Every attribute is kept as a string- or long-keyed value
' in mCus and read back through properties shown in a property grid. The concrete grade falls back
' to the floor's wall level when none is stored. The three rebar properties normalize the user's
' text and check it against a regex pattern fetched by name from the system database. Only the
' matched text is stored.
Imports RenraRio.XDbSymble
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports FenreNexCommon.Sort
Imports RenraRio.TypeConverterEx
Imports RenraRio.DB.AiFmSysDataConfig
Namespace XDbSymble
    ''' <summary>
    ''' 墙图例定义与标识
    ''' </summary>
    Public Class XSymbleCoreWall
        Inherits XSymbleBaseWall
        Friend Sub New()
        End Sub
        ''' <summary>
        ''' 墙图例定义与标识
        ''' </summary>
        ''' <param name="floor">楼层编号 </param>
        Friend Sub New(ByVal bloRec As AxMxDrawXLib.AxMxDrawX,
                       ByVal floor As Integer,
                       ByVal name As String,
                       ByVal width As Integer)
            ' Width is checked before Init and before any attribute is written.
            IsInvalidIntValueThrowException(width, "墙体宽度不能为非数值类型")
            MyBase.Init(bloRec)
            ' Stores the type name, width and floor number. The drawing name from GetFullName and
            ' SkyGuid are stored as the block's unique id.
            mCus.SetString("BlockType", name)
            mCus.SetLong("Wid", width)
            mCus.SetLong("floor", floor)
            mCus.SetString("DrawName", GetFullName())
            mCus.SetString("BlockUnique", SkyGuid)
        End Sub
        <Browsable(False)>
        Public Overrides ReadOnly Property ComponentTypeOutSide As String
            Get
                ' Same SkyGuid value that the constructor stores under BlockUnique.
                Return SkyGuid
            End Get
        End Property
        <[Category]("构件属性"),
        DisplayName("结构类别"),
        TypeConverter(GetType(RenraRio.TypeConverterEx.ComboListConverter)),
        ComboList(New String() {"砼内墙", "砼外墙", "虚墙"}),
        Browsable(True),
        PropertyOrder(11)>
        Public Overrides Property StructureType As String
            Get
                ' Stored under the key "TypeConverter". ComboList only offers the choices, and the
                ' setter stores any string given.
                Return mCus.GetString("TypeConverter")
            End Get
            Set(ByVal value As String)
                mCus.SetString("TypeConverter", value)
            End Set
        End Property
        ''' <summary>
        ''' 构件强度,圈梁不需要设置
        ''' </summary>
        <[Category]("构件属性"),
        TypeConverter(GetType(RenraRio.TypeConverterEx.ConcreteStrengthGradeConverter)),
        DisplayName("强度"),
        Browsable(True),
        PropertyOrder(12)>
        Public Overrides Property ConcreteStrengthGrade As String
            Get
                Dim con As String = mCus.GetString("Concrete")
                ' With no grade stored, the floor's WallLevel is returned but not saved, so it
                ' follows later floor changes. If the floor is not found, the blank value is
                ' returned.
                If String.IsNullOrWhiteSpace(con) Then
                    Dim floor As FloorLevel = m_DbM.FloorManager.GetFloorLevelByFloorId(FloorId)
                    If floor IsNot Nothing Then
                        con = floor.WallLevel
                    End If
                End If
                Return con
            End Get
            Set(ByVal value As String)
                mCus.SetString("Concrete", value)
            End Set
        End Property


#Region "钢筋信息"
        <[Category]("钢筋信息"),
        DisplayName("水平分布钢筋"),
        PropertyOrder(31)>
        Public Property spfb As String
            Get
                Return mCus.GetString("spfb")
            End Get
            Set(value As String)
                ' Nothing or an empty string clears the stored value. Whitespace-only text still
                ' goes through the pattern check.
                If value Is Nothing Then
                    mCus.SetString("spfb", "")
                    Exit Property
                End If
                If value = "" Then
                    mCus.SetString("spfb", "")
                    Exit Property
                End If
                ' Uppercasing turns lowercase Cyrillic ф into Ф, which is then replaced, so
                ' "ф8@200" becomes "⌀8@200" before matching.
                value = value.ToUpper
                value = value.Replace("Ф", "⌀")
                Dim matchItem As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("名称标注与图纸入库格式")
                ' Only the matched substring is stored, so text outside the match is dropped. On
                ' no match, the pattern's explanation is shown and the previous value stays.
                Dim regexMatch As Match = Regex.Match(value, matchItem.Value)
                If regexMatch.Success Then
                    mCus.SetString("spfb", regexMatch.Value)
                Else
                    MsgBox(matchItem.Explain, , "提示")
                End If
            End Set
        End Property
        <[Category]("钢筋信息"),
        DisplayName("垂直分布钢筋"),
        PropertyOrder(32)>
        Public Property czfb As String
            Get
                Return mCus.GetString("czfb")
            End Get
            Set(value As String)
                If value Is Nothing Then
                    mCus.SetString("czfb", "")
                    Exit Property
                End If
                If value = "" Then
                    mCus.SetString("czfb", "")
                    Exit Property
                End If
                value = value.ToUpper
                value = value.Replace("Ф", "⌀")
                ' Same flow as spfb but checked against a different named pattern.
                Dim matchItem As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("名称标注与图纸入库格式6_8_10@100")
                Dim regexMatch As Match = Regex.Match(value, matchItem.Value)
                If regexMatch.Success Then
                    mCus.SetString("czfb", regexMatch.Value)
                Else
                    MsgBox(matchItem.Explain, , "提示")
                End If
            End Set
        End Property
        <[Category]("钢筋信息"),
        PropertyOrder(33),
        DisplayName("砼墙拉筋")>
        Public Property qtljj As String
            Get
                Return mCus.GetString("qtljj")
            End Get
            Set(value As String)
                If value Is Nothing Then
                    mCus.SetString("qtljj", "")
                    Exit Property
                End If
                If value = "" Then
                    mCus.SetString("qtljj", "")
                    Exit Property
                End If
                value = value.ToUpper
                value = value.Replace("Ф", "⌀")
                ' Only the first at-sign variant found is replaced. For example, "⌀6A600" becomes
                ' "⌀6@600".
                If value.Contains("a") Then
                    value = value.Replace("a", "@")
                ElseIf value.Contains("A") Then
                    value = value.Replace("A", "@")
                ElseIf value.Contains("＠") Then
                    value = value.Replace("＠", "@")
                ElseIf value.Contains("＠") Then
                    value = value.Replace("＠", "@")
                End If
                ' Turns every ⌀ after the first into "*". For example, "⌀6⌀8@600" becomes
                ' "⌀6*8@600".
                ChangeAt(value)
                Dim matchItem As RebarRegexClass = m_DbM.SystemDb.GetRebarMatchItem("名称标注与图纸入库格式L_6_8_1000")
                Dim regexMatch As Match = Regex.Match(value, matchItem.Value)
                If regexMatch.Success Then
                    mCus.SetString("qtljj", regexMatch.Value)
                Else
                    MsgBox(matchItem.Explain, , "提示")
                End If
            End Set
        End Property

        ''' <summary>
        ''' ByRef lets the rebuilt string replace the caller's variable.
        ''' </summary>
        Private Sub ChangeAt(ByRef value As String)
            value.Trim()
            Dim list As List(Of Char) = value.ToCharArray().ToList()
            Dim index As Integer = 0
            Dim str As String = ""
            For Each item In list
                ' The counter counts ⌀ characters. The first occurrence (index 1) is kept, and
                ' each later one (index 2 and up) is written as "*".
                If item = "⌀" Then
                    index = index + 1
                    If index > 1 Then
                        item = "*"c
                    End If
                End If
                str &= item
            Next
            value = str
        End Sub
#End Region

        Public Overrides Function GetGuid() As Integer
            ' Returns a fixed constant, the same for every instance of this class.
            Return &H4E2D
        End Function
    End Class
End Namespace
