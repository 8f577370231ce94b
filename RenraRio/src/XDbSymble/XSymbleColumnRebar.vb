' Keeps an in-memory list of column rebar instances for a column rebar symbol.
' RefreshListXInstanceColumnRebar rebuilds the list by scanning the drawing's custom entities, and
' RemoveXInstanceColumnRebar drops one entry by handle. The constructor that takes a drawing
' control binds the symbol through the base Init first, then writes its key name and full name
' into mCus.
Imports RenraRio.XDbInstance
Imports MxDrawXLib

Namespace XDbSymble

    Public Class XSymbleColumnRebar
        Inherits XSymble

        Public listXInstanceColumnRebar As List(Of XInstanceColumnRebar)


        Public Overrides Sub RecoverDefult()
            Throw New NotImplementedException()
        End Sub

        Protected Overrides Function GetFullName() As String
            Throw New NotImplementedException()
        End Function

        Public Overrides ReadOnly Property ComponentTypeOutSide As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function GetGuid() As Integer
            Return 20023
        End Function

        Friend Sub New()
            listXInstanceColumnRebar = New List(Of XInstanceColumnRebar)
        End Sub

        Friend Sub New(cadobj As AxMxDrawXLib.AxMxDrawX)
            listXInstanceColumnRebar = New List(Of XInstanceColumnRebar)
            MyBase.Init(cadobj)
            mCus.SetString(KeyName, GuidDefine.Column_Rebar)
            mCus.SetString(KeyFullName, CFrameType.Column)
        End Sub

        ''' <summary>
        ''' Only the first entry with a matching handle is removed. Returning straight after Remove
        ''' stops the loop from stepping over the list it just changed. If nothing matches, the list
        ''' is left as it is.
        ''' </summary>
        Public Sub RemoveXInstanceColumnRebar(pHandle As String)
            For Each item In listXInstanceColumnRebar
                If item.GetHandle = pHandle Then
                    listXInstanceColumnRebar.Remove(item)
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' MakeCurrentOcx runs before the scan so the entity query works on this symbol's control.
        ''' The list is then cleared and refilled with entities whose Guid is GuidDefine.TSymble and
        ''' whose KeyMemo string equals FeatureCoulumnRebar.
        ''' </summary>
        Public Sub RefreshListXInstanceColumnRebar()
            mCadObj.MakeCurrentOcx()
            listXInstanceColumnRebar.Clear()
            Dim lst = RaldaZa.MxBase.MxGraphic.GraphicFilter.GetAllEntity1("", "", Nothing)
            For Each ent As MxDrawCustomEntity In lst
                If ent.Guid = GuidDefine.TSymble Then
                    Dim memo = ent.GetString(KeyMemo)
                    If memo = FeatureCoulumnRebar Then
                        Dim xInstanceColumnRebar = XElementCreate.CreateXInstanceColumnRebar(ent)
                        listXInstanceColumnRebar.Add(xInstanceColumnRebar)
                    End If
                End If
            Next
        End Sub

        Public Sub UpDataColumnRebar(pColumn As XSymbleColunm)
        End Sub

    End Class
End Namespace
