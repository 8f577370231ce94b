' Adds the beam entry to the component tree's context menu and to the create popup. Choosing it
' runs CreatNewFun through the command manager, which creates one beam on the active floor.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptBeam
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbBeam.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun))
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbBeam.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' IsFocused is set to True only while the beam is created and is set back to False
            ' afterwards.
            m_DbM.MxDraw.RefreshParam.IsFocused = True
            ' The beam gets a new name for the active floor and the fixed values 200, 400 and C25.
            ' Its stirrup count is then set to 2.
            Dim beam = m_DbM.MxDraw.CreateXSymbleBeam(m_DbM.MxDraw.GetNewBeamName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 200, 400, "C25", False)
            beam.StirrupsNum = 2
            m_DbM.MxDraw.RefreshParam.IsFocused = False
        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class
End Class
End Namespace
