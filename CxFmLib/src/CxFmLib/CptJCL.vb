' Adds the JCL entry to the component tree's menus. Its CreatNewFun command creates one foundation
' beam on the active floor.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptJCL
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbJCL.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun))
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbJCL.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' IsFocused is set to True only while the beam is created and is set back to False
            ' afterwards.
            m_DbM.MxDraw.RefreshParam.IsFocused = True
            ' The foundation beam gets a new JCL name and the fixed values 300, 500 and C25. The
            ' stirrup count is set to 2 afterwards.
            Dim DLJC = m_DbM.MxDraw.CreateXSymbleFoundationBeam(m_DbM.MxDraw.GetNewJCLName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 300, 500, "C25", False)
            DLJC.StirrupsNum = 2
            m_DbM.MxDraw.RefreshParam.IsFocused = False
        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class
End Class
End Namespace
