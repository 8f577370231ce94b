' Offers three column entries in the tree menu and the create popup. Rectangular and circular
' entries both run the same CreatNewFun command, with the clicked name passed as its argument to
' pick the shape. The text column entry instead starts the shared DrawTool on the text column
' layer. It needs a focused tree node and stops any running commands first.
Imports DevExpress.XtraBars
Imports RenraRio
Namespace CxFmLib
Public Class CptColumn
    Inherits CptListBase

    Public Sub New(pComponentList As ComponentList, cmTreeList As ContextMenuStrip, PopMenuCreate As PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(sendObj As Object, btnName As String)
        Select Case btnName
            Case DbColunmRect.TableName
                ' btnName becomes inObjs(0) in CreatNewFun, so this label must match a Case there.
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun), btnName)


            Case DbColunmCircle.TableName
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun), btnName)


            Case DbTextColunm.TableName
                ' With no focused node in the component tree, nothing happens.
                If mComponentList.ComponentTreeList.FocusedNode Is Nothing Then Return
                m_DbM.CptCadObj.StopAllCommand()
                ' The argument 0 selects the column text mode of DrawTool. The DLJC list passes 1
                ' for its own text entry.
                BelneVia.Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CydeTro.DrawTool), 0, DbTextColunm.LayerName)
        End Select
    End Sub

    Public Overrides Function GetNewName(pId As Long) As String()
        Return {DbColunmRect.TableName, DbColunmCircle.TableName, DbTextColunm.TableName}
    End Function
    Private Class CreatNewFun
        Inherits BelneVia.Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(id As Short, ParamArray inObjs() As Object)
            ' Any other name matches no Case, and nothing is created. Both shapes take their names
            ' from GetNewPoleName, so they share one naming sequence. The rectangle is 400 by 400
            ' and the circle is 250.
            Select Case CStr(inObjs(0))
                Case DbColunmRect.TableName
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    Dim rectColunm = m_DbM.MxDraw.CreateXSymbleRectColunm(m_DbM.MxDraw.GetNewPoleName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 400, 400, False)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
                Case DbColunmCircle.TableName
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    Dim CircleColunm = m_DbM.MxDraw.CreateXSymbleCircleColunm(m_DbM.MxDraw.GetNewPoleName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 250, False)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
            End Select

        End Sub

        Public Overrides Function GetName() As String
            Return "创建"
        End Function
    End Class

End Class
End Namespace
