' Adds the core wall entry to the component tree's context menu and to the create popup. Choosing
' it runs CreatNewFun through the command manager, which creates one core wall on the active
' floor.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptCoreWall
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbCoreWall.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun))
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbCoreWall.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' IsFocused is set to True only while the wall is created and is set back to False
            ' afterwards.
            m_DbM.MxDraw.RefreshParam.IsFocused = True
            ' The wall gets a new core wall name for the active floor and a fixed value of 200.
            Dim coreWall = m_DbM.MxDraw.CreateXSymbleCoreWall(m_DbM.MxDraw.GetNewCoreWallName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 200, False)
            m_DbM.MxDraw.RefreshParam.IsFocused = False
        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class
End Class
End Namespace
