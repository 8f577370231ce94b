' Shows a floating property editor for a selected symbol and applies a symbol's handle to the
' selected drawing entities. Start and Close switch the dock panel on and off. Start sends two
' recognised component types to CreateUpdataPropertyControl through the shared instance saved by
' the constructor, so an instance must be built before Start is called.
' CreateUpdataPropertyControl reuses a hosted editor whose component type matches, or else builds
' one and places it below the drawing control. SetEntityXSymble clears errors through
' SetRepairError, tags each selected custom entity with the symbol, then rebuilds the selection
' and raises the repair event.
Imports RenraRio
Imports RenraRio.XComponentParam
Imports RenraRio.XDbSymble
Imports RenraRio.DB
Imports RenraRio.CxEvent
Imports AlriDor
Imports CxFmLib.QuickUpdata

Imports MxDrawXLib

Namespace CxFmLib
Public Class UpdataPropertyControl
    ''' <summary>
    ''' Shared reference to the last constructed instance; Start calls through it.
    ''' </summary>
    Private Shared mUpdataPropertyControl As UpdataPropertyControl
    Private mIsXsymble As Boolean = False
    Public Sub New()
        ProtectionRuntime.Bootstrap.Start()
        ProtectionRuntime.Loader.Start()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        mUpdataPropertyControl = Me

    End Sub

    Private Sub CreateUpdataPropertyControl(ByVal sy As XSymble, ByVal isXsymble As Boolean)
        If sy Is Nothing Then Return
        m_UiM.GuidanceTool.SetInfo(String.Format(ObfuscatedStrings.Decoder.GetString(8464), sy.ComponentType, sy.FullName))
        ' Only one editor is kept: a matching editor is refreshed and reused, while others are
        ' removed and disposed.
        For Each cs As Control In Me.PanelControl2.Controls
            If TypeOf cs Is IUpdataProperty = False Then Continue For
            Dim udp As IUpdataProperty = cs
            If udp.GetComponentType = sy.ComponentType Then
                udp.RefreshData(sy, isXsymble)
                Return
            Else
                Me.PanelControl2.Controls.Remove(cs)
                cs.Dispose()
            End If
        Next
        Dim cxc As Control = Nothing
        Dim h As Integer = 175

        Dim Dock As DevExpress.XtraBars.Docking.DockPanel = m_UiM.ControlManage.GetItem(EControlName.UpdataProperty)


        ' Only the two component types also checked in Start get an editor; any other type returns
        ' with nothing added.
        Select Case sy.ComponentType
            Case ObfuscatedStrings.Decoder.GetString(2194)
                cxc = New UProColumnControl
                Dock.FloatSize = New System.Drawing.Size(150, h)
            Case ObfuscatedStrings.Decoder.GetString(2182)
                cxc = New UProIFControl
                Dock.FloatSize = New System.Drawing.Size(150, h)
            Case Else
                Return
        End Select

        ' The float location is the screen position of the drawing control's top-left corner moved
        ' down 62 pixels, so an origin of (100, 200) gives (100, 262).
        Dim p As Point = m_DbM.CptCadObj.PointToScreen(Point.Empty)
        p.Y += 62
        Dock.FloatLocation = p
        DirectCast(cxc, IUpdataProperty).RefreshData(sy, isXsymble)
        cxc.Dock = DockStyle.Fill
        Me.PanelControl2.Controls.Add(cxc)
    End Sub

    ''' <summary>
    ''' 为所有实体设置系统键
    ''' </summary>
    Public Shared Sub SetEntityXSymble(ByVal mSy As XSymble)

        Dim ss As MxDrawSelectionSet = New MxDrawSelectionSetClass
        ' Reads the entities currently selected in the drawing; an empty selection returns with
        ' nothing changed.
        ss.CurrentSelect(Nothing)
        If ss.Count = 0 Then
            Return
        End If
        ' The selection is cleared and then rebuilt from the ids of the custom entities processed
        ' below, so other entities drop out of it.
        m_DbM.ClearAllSelect()
        Dim ids As New List(Of Long)
        Dim isRepair As Boolean = False
        For j As Integer = 0 To ss.Count - 1
            Dim oCus As MxDrawEntity = ss.Item(j)
            If TypeOf oCus Is MxDrawCustomEntity = False Then
                Continue For
            End If
            Dim cus As MxDrawCustomEntity = oCus
            If SetRepairError(cus) = True Then
                isRepair = True
            End If
            ' Each custom entity is tagged with the symbol's handle and then opened for write.
            SetBlockName(cus, mSy.GetHandle)
            cus.AssertWriteEnabled()
            ids.Add(cus.ObjectID)
        Next

        m_DbM.AddCurrentSelect(ids)
        m_DbM.CptCadObj.UpdateDisplay()
        m_DbM.RaiseUpdataErrorEnd(m_DbM.CptCadObj, New UpdataErrorEndArgs(mSy)) '触发修复事件2016年5月18日
    End Sub

    ''' <summary>
    ''' 是否修复error
    ''' </summary>
    ''' <param name="cus"></param>
    ''' <remarks></remarks>
    Public Shared Function SetRepairError(ByVal cus As MxDrawCustomEntity) As Boolean
        ' Entities without an error return False and are left unchanged.
        If CptErrorTypeUtil.HasError(cus) = False Then
            Return False
        End If
        ' Errors are cleared only when a colour is found for the entity's component type in the
        ' system colour table.
        Dim CmColor As MxDrawMcCmColor = m_DbM.SystemDb.GjColor.GetGjColorItemByType(GetComponentType(m_DbM.CptCadObj, cus.ObjectID)).GetMxColor()
        If CmColor IsNot Nothing Then
            CptErrorTypeUtil.ClearAllError(cus)
        End If
        cus.AssertWriteEnabled()
        Return True
    End Function

    Public Shared Sub Start(ByVal sy As XSymble, ByVal isXSymble As Boolean)
        Dim Dock As DevExpress.XtraBars.Docking.DockPanel = m_UiM.ControlManage.GetItem(EControlName.UpdataProperty)
        ' The panel is shown only for the two editable types; any other type hides it.
        If sy.ComponentType = ObfuscatedStrings.Decoder.GetString(2194) OrElse sy.ComponentType = ObfuscatedStrings.Decoder.GetString(2182) Then
            mUpdataPropertyControl.CreateUpdataPropertyControl(sy, isXSymble)
            Dock.Visible = True
        Else
            Dock.Visible = False
        End If

    End Sub

    Public Shared Sub Close()
        ' Only hides the panel; the hosted editor stays and can be reused by the next Start.
        Dim Dock As DevExpress.XtraBars.Docking.DockPanel = m_UiM.ControlManage.GetItem(EControlName.UpdataProperty)
        Dock.Visible = False
    End Sub

End Class
End Namespace
