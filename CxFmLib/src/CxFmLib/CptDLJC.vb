' Offers two entries. The DLJC entry runs CreatNewFun, which creates one symbol with default sizes
' on the active floor. The text entry starts the shared DrawTool in mode 1 on the DLJC text layer.
' That entry needs a focused tree node and stops all running commands before it starts.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptDLJC
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbDLJC.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun))


            Case DbDLJCText.TableName
                ' With no focused node in the component tree, nothing happens.
                If mComponentList.ComponentTreeList.FocusedNode Is Nothing Then Return
                m_DbM.CptCadObj.StopAllCommand()
                ' The mode value 1 differs from the 0 used by the column list.
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CydeTro.DrawTool), 1, DbDLJCText.LayerName)
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbDLJC.TableName, DbDLJCText.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)

            ' IsFocused is set to True only while the symbol is created and is set back to False
            ' afterwards.
            m_DbM.MxDraw.RefreshParam.IsFocused = True
            ' Created with a new DLJC name for the active floor and the fixed values 1200, 1200
            ' and 400.
            Dim DLJC = m_DbM.MxDraw.CreateXSymbleIFFirst(m_DbM.MxDraw.GetNewDljcName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 1200, 1200, 400, False)
            m_DbM.MxDraw.RefreshParam.IsFocused = False
        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class


End Class
End Namespace
