' Tracks symbols under their names so a closed polyline can be matched to a stored symbol's
' geometry, and hands out unused default symbol names. InitData must run first: it sets the
' default name, optionally drops newly recognized symbols, fills the name index, and raises the
' suffix counter from existing default-named symbols. GetAreaGraphyInfo reads the name index and
' may step through bracketed variants of a name. GetMaxDefultName uses the counter and the
' first-use flag that InitData set.
Imports RaldaZa.MxBase
Imports RenraRio
Imports Microsoft.VisualBasic
Imports MxDrawXLib
Imports RaldaZa.Tool
Namespace CxFmLib
''' <summary>
''' 图形到图块的映射关系
''' </summary>
''' <remarks></remarks>
Public Class SymbleRecoMgr
    Public Sub New()
        DefultSyDic = New Dictionary(Of String, XDbSymble.XSymble)
    End Sub
    Public Property DefultSyDic As Dictionary(Of String, XDbSymble.XSymble)

    ''' <summary>
    '''  初始化数据
    ''' </summary>
    ''' <param name="listsy"></param>
    ''' <param name="defualtName"></param>
    ''' <remarks></remarks>
    Public Sub InitData(listsy As List(Of XDbSymble.XSymble), defualtName As String, isDelSymle As Boolean)
        _DefaultName = defualtName

        If listsy Is Nothing OrElse listsy.Count = 0 Then
            Clear()
            Exit Sub
        End If


        ' An index loop is used because RemoveAt shifts later items down, so the index only
        ' advances when nothing is removed; the caller's list itself loses these items.
        If isDelSymle Then
            Dim index As Integer = 0
            Do While index < listsy.Count
                Dim sy = listsy(index)
                If sy.IsRecoNew Then
                    m_DbM.MxDraw.DeleteByXSymble(sy, False)
                    listsy.RemoveAt(index)
                Else
                    index += 1
                End If
            Loop
        End If

        For Each sy In listsy
            AddXSymble(sy)

            ' Only default-named symbols go into DefultSyDic and can move the counter.
            If Not sy.Name.Contains(DefaultName) Then
                Continue For
            End If

            If Not DefultSyDic.ContainsKey(sy.FullName) Then
                AddDefaultXSymble(sy)
            End If

            ' With default "Sym", the name "Sym12" or "Sym(12)" leaves "12" and can raise the counter
            ' to 12. A non-numeric remainder is skipped.
            Dim numstr = sy.Name.Replace(DefaultName, "").Trim("("c, ")"c)
            ' The bare default name is the first one handed out, so it is not handed out again.
            If numstr = "" Then mIsFirstGetDefult = False
            If Not IsNumeric(numstr) Then
                Continue For
            End If

            If (mDefultNum < CInt(numstr)) Then
                mDefultNum = CInt(numstr)
            End If
        Next
    End Sub

    ''' <summary>
    ''' An Integer set to Nothing is 0, so the comparison with Nothing in GetMaxDefultName tests for
    ''' zero.
    ''' </summary>
    Private mDefultNum As Integer = Nothing
    Private mIsFirstGetDefult As Boolean = True
    ''' <summary>
    '''   获得一个默认的符号名
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMaxDefultName() As String
        ' With default "Sym" and nothing loaded, the calls return "Sym", then "Sym(1)", then
        ' "Sym(2)". If InitData saw "Sym(3)", the next call returns "Sym(4)".
        If mDefultNum = Nothing Then
            If mIsFirstGetDefult Then
                mIsFirstGetDefult = False
                Return _DefaultName
            End If
        End If

        mDefultNum += 1
        Return _DefaultName + "(" + CStr(mDefultNum) + ")"
    End Function


    ''' <summary>
    ''' Walks name variants until one either holds a geometry match or has a symbol not flagged as
    ''' newly recognized; an unused name falls through to the default shape.
    ''' </summary>
    Public Function GetAreaGraphyInfo(srcPl As MxDrawPolyline, name As String, ByRef pResult As ResultDrawPointComponent) As Boolean

        ' A new result is created even when False is returned, so the caller never keeps an old
        ' result.
        pResult = New ResultDrawPointComponent

        Dim newName = name
        Do
            If mSymbleDic.ContainsKey(newName) Then
                Dim syList As List(Of XDbSymble.XSymble) = mSymbleDic(newName)
                Dim noNewSy As XDbSymble.XSymble = Nothing


                For Each sy In syList
                    Dim pl = sy.GetGeometry()
                    ' The result's insert point, rotation and mirror flag are passed to the
                    ' comparison so it can place the symbol against the source polyline.
                    If MxMath.PolylineUtil.IsSameClosedPolyline(pl, srcPl, pResult.InsertPt, pResult.RotateAng, pResult.IsMirror) Then
                        pResult.Obj = srcPl
                        pResult.XSymble = sy
                        pResult.Name = newName

                        pResult.MappingSymble = EMappingSymble.MappingSymbleGraphy
                        Return True
                    End If


                    If Not sy.IsRecoNew Then
                        noNewSy = sy
                    End If
                Next

                ' Every symbol under this name is newly recognized, so the next bracketed name is
                ' tried. If GetBracketNum gives 0, "(1)" is appended; otherwise the bracket holds
                ' that number plus one.
                If noNewSy Is Nothing Then
                    Dim bkStr = BelneVia.RegexClass.GetBracketNum(newName)
                    If bkStr = 0 Then
                        newName = newName + "(1)"
                    Else
                        newName = BelneVia.RegexClass.ReplaceBracketContent(newName, (bkStr + 1))
                    End If
                Else
                    ' A name owned by an existing symbol is kept only if the source has the
                    ' default shape; it is not renamed.
                    Dim pl1 = MxMath.PolylineUtil.GetDefultPolyline(srcPl)
                    If MxMath.PolylineUtil.IsSameClosedPolyline(pl1, srcPl, pResult.InsertPt, pResult.RotateAng, pResult.IsMirror) Then
                        pResult.Obj = pl1
                        pResult.XSymble = noNewSy
                        pResult.Name = newName
                        pResult.MappingSymble = EMappingSymble.MappingSymbleNoMappingGraphy
                        Return True
                    End If

                    Return False
                End If
            Else
                Exit Do
            End If
        Loop

        ' Reached only for a name with no entry, so pResult.XSymble is left unset.
        Dim defultPl = MxMath.PolylineUtil.GetDefultPolyline(srcPl)
        If Not MxMath.PolylineUtil.IsSameClosedPolyline(defultPl, srcPl, pResult.InsertPt, pResult.RotateAng, pResult.IsMirror) Then
            Return False
        End If

        pResult.Obj = defultPl
        pResult.Name = newName
        pResult.MappingSymble = EMappingSymble.NoMappingSymbleGraphy
        Return True
    End Function
    ''' <summary>
    ''' Groups by short Name, and symbols with the same name stay in insertion order.
    ''' </summary>
    Public Sub AddXSymble(sy As XDbSymble.XSymble)
        If Not mSymbleDic.ContainsKey(sy.Name) Then
            Dim list = New List(Of XDbSymble.XSymble)
            list.Add(sy)
            mSymbleDic.Add(sy.Name, list)
        Else
            mSymbleDic(sy.Name).Add(sy)
        End If
    End Sub

    ''' <summary>
    ''' Keyed by FullName, and the first symbol stored under a key wins.
    ''' </summary>
    Public Sub AddDefaultXSymble(sy As XDbSymble.XSymble)
        If DefultSyDic.ContainsKey(sy.FullName) Then
            Return
        End If

        DefultSyDic.Add(sy.FullName, sy)
    End Sub

    ''' <summary>
    ''' Checks only default-named symbols by FullName, not the name index.
    ''' </summary>
    Public Function Contains(name As String) As Boolean
        Return DefultSyDic.ContainsKey(name)
    End Function

    Public Sub Clear()
        DefultSyDic.Clear()
        mSymbleDic.Clear()
        mDefultNum = Nothing
    End Sub
    ''' <summary>
    ''' Keyed by Name, whereas DefultSyDic is keyed by FullName.
    ''' </summary>
    Private mSymbleDic As New Dictionary(Of String, List(Of XDbSymble.XSymble))
    Private _DefaultName As String
    Public ReadOnly Property DefaultName() As String
        Get
            Return _DefaultName
        End Get
    End Property
End Class
End Namespace
