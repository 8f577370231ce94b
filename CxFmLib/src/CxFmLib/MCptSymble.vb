' Two list classes supply the captions offered for creating new symbols and turn a clicked caption
' into a creation on the active floor. ItemClick passes the caption, together with CptCadObj and
' the nested CreatNewFun type, to ExcuteCmdManager.Excute. CreatNewFun.CommandRunning receives
' that caption as inObjs(0) and picks the matching MxDraw creation call. Every creation call is
' bracketed by setting RefreshParam.IsFocused to True and back to False. The captions returned by
' GetNewName must match the Case labels exactly, or a click creates nothing.
Imports RenraRio
Imports BelneVia
Imports AlriDor
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports System.Windows.Forms

Namespace CxFmLib
Public Class CptBoard
    Inherits CptListBase

    Public Sub New(ByVal pComponentList As ComponentList, ByVal cmTreeList As ContextMenuStrip, ByVal PopMenuCreate As DevExpress.XtraBars.PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    ''' <summary>
    ''' The button caption becomes the first argument of CommandRunning in the nested CreatNewFun.
    ''' This is how the clicked caption reaches the code that creates the symbol.
    ''' </summary>
    Public Overrides Sub ItemClick(ByVal sendObj As Object, ByVal btnName As String)
        Call Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun), btnName)
    End Sub

    ''' <summary>
    ''' The id picks which captions are offered: 6 gives one caption, 8 gives three, and 9 gives
    ''' one. Any other id, such as 7, gives all five. Every caption returned here has a matching
    ''' Case in CreatNewFun.
    ''' </summary>
    Public Overrides Function GetNewName(ByVal pId As Int64) As String()
        If pId = 6 Then
            Return New String() {"板块"}
        ElseIf pId = 8 Then
            Return New String() {"楼板配筋", "墙配筋", "空调板配筋"}
        ElseIf pId = 9 Then
            Return New String() {"飘窗板配筋"}
        Else
            Return New String() {"板块", "楼板配筋", "墙配筋", "空调板配筋", "飘窗板配筋"}
        End If
    End Function
    Private Class CreatNewFun
        Inherits Command.ExcuteSingleCmdBase
        ''' <summary>
        ''' A caption that matches no Case falls through the Select, so nothing is created. The
        ''' created objects are kept in locals and not used afterwards.
        ''' </summary>
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim CptStr As String = inObjs(0)
            Select Case CptStr
                Case "板块"
                    ' IsFocused is True only while the creation call runs.
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    ' The board takes its name from GetNewBoadName for the active floor. It is
                    ' created with the fixed arguments 100 and False.
                    Dim pSymbleBorad As XDbSymble.XSymbleBoard = m_DbM.MxDraw.CreateXSymbleBoard(m_DbM.MxDraw.GetNewBoadName(m_UiM.ActivityFloor), m_UiM.ActivityFloor, 100, False)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
                Case "楼板配筋"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    ' The rebar cases differ only in their name generator, caption and parameter
                    ' names. This case and the wall case pass Nothing in place of a second
                    ' parameter name.
                    Dim pSymbleBoarRebar As XDbSymble.XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(m_UiM.ActivityFloor, m_DbM.MxDraw.GetNewBoadRebarMJName(m_UiM.ActivityFloor), "楼板配筋", "RebarParamA", Nothing)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False

                Case "墙配筋"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    Dim pSymbleBoarRebar As XDbSymble.XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(m_UiM.ActivityFloor, m_DbM.MxDraw.GetNewBoadRebarDJName(m_UiM.ActivityFloor), "墙配筋", "RebarParamA", Nothing)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
                Case "空调板配筋"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    ' This case and the next one pass both "RebarParamA" and "RebarParamB".
                    Dim pSymbleBoarRebar As XDbSymble.XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(m_UiM.ActivityFloor, m_DbM.MxDraw.GetNewBoadRebarKBMJName(m_UiM.ActivityFloor), "空调板配筋", "RebarParamA", "RebarParamB")
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
                Case "飘窗板配筋"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    Dim pSymbleBoarRebar As XDbSymble.XSymbleBoardRebar = m_DbM.MxDraw.CreateXSymbleBoardRebar(m_UiM.ActivityFloor, m_DbM.MxDraw.GetNewBoadRebarBFJName(m_UiM.ActivityFloor), "飘窗板配筋", "RebarParamA", "RebarParamB")
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
            End Select
        End Sub
        Public Overrides Function GetName() As String
            Return "新建"
        End Function
    End Class

End Class

Public Class CptMcd
    Inherits CptListBase

    Public Sub New(ByVal pComponentList As ComponentList, ByVal cmTreeList As ContextMenuStrip, ByVal PopMenuCreate As DevExpress.XtraBars.PopupMenu)
        MyBase.New(pComponentList, cmTreeList, PopMenuCreate)
    End Sub
    Public Overrides Sub ItemClick(ByVal sendObj As Object, ByVal btnName As String)
        Call Command.ExcuteCmdManager.Excute(m_DbM.CptCadObj, GetType(CreatNewFun), btnName)
    End Sub

    ''' <summary>
    ''' The same two captions are returned whatever pId is.
    ''' </summary>
    Public Overrides Function GetNewName(ByVal pId As Int64) As String()
        Return New String() {"门", "窗"}
    End Function

    Private Class CreatNewFun
        Inherits Command.ExcuteSingleCmdBase
        Protected Overrides Sub CommandRunning(ByVal id As Short, ByVal ParamArray inObjs() As Object)
            Dim CptStr As String = inObjs(0)
            Select Case CptStr
                Case "门"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    ' A door is created with the fixed values 1000 and 2100; a window in the next
                    ' case gets 1200 and 1500. Each takes a generated name and the active floor.
                    Dim pSymbleDoor As XDbSymble.XSymbleDoorWindowHole = m_DbM.MxDraw.CreateXSymbleDoor(m_DbM.MxDraw.GetNewMName(), 1000, 2100, m_UiM.ActivityFloor, False)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
                Case "窗"
                    m_DbM.MxDraw.RefreshParam.IsFocused = True
                    Dim pSymbleWindow As XDbSymble.XSymbleDoorWindowHole = m_DbM.MxDraw.CreateXSymbleWindow(m_DbM.MxDraw.GetNewCName(), 1200, 1500, m_UiM.ActivityFloor, False)
                    m_DbM.MxDraw.RefreshParam.IsFocused = False
            End Select
        End Sub
        Public Overrides Function GetName() As String
            Return "新建"
        End Function
    End Class

End Class

End Namespace
