' Adds the FBJC entry to the component tree's menus. Its CreatNewFun command creates one raft
' foundation board on the active floor. The board is placed from that floor's level as returned by
' the floor manager. If no level exists, nothing is created.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptFBJC
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbFBJC.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun))
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbFBJC.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            m_DbM.MxDraw.RefreshParam.IsFocused = True
            Dim Floor As Integer = m_UiM.ActivityFloor
            ' If the floor has no level entry, IsFocused is cleared before the early return, so it
            ' does not stay True.
            Dim PFloorLevel = m_DbM.FloorManager.GetFloorLevel(Floor, 0)
            If PFloorLevel Is Nothing Then
                m_DbM.MxDraw.RefreshParam.IsFocused = False
                Return
            End If
            Dim fh = PFloorLevel.Level
            ' The third number is the level moved down by 200 thousandths. For example, fh = 3
            ' gives (3000 - 200) / 1000 = 2.8. The 200 passed before fh is the same value in
            ' unscaled form.
            Dim FBJC = m_DbM.MxDraw.CreateXSymbleRaftFoundationBoard(m_DbM.MxDraw.GetNewRFBoadName(Floor), Floor, 200, fh, (fh * 1000 - 200) / 1000, 0, False)
            m_DbM.MxDraw.RefreshParam.IsFocused = False
        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class

End Class
End Namespace
