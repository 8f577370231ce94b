''' <summary>
''' 控件联动，防止一个功能的变化导致其他控件的来回交互导致无限循环
''' </summary>
''' <remarks></remarks>
Public Class MangerLinkComponet
    ''' <summary>
    ''' Pairs each drawing toggle with the component that switches it. Shield saves all four values,
    ''' turns them off and disables the components. ReShield puts them back.
    ''' </summary>
    Private PickObjControls As Dictionary(Of LinkComponentFunction, CxLinkComponent)

    Private MxDraw As AxMxDrawXLib.AxMxDrawX
    Friend Sub New(pMxDraw As AxMxDrawXLib.AxMxDrawX)
        MxDraw = pMxDraw

        PickObjControls = New Dictionary(Of LinkComponentFunction, CxLinkComponent)
        ' Each entry starts with a placeholder Button, so Enable works before AddLinkComponent
        ' supplies the real one. Every name must match a public property of this class, because
        ' Shield and ReShield find it by reflection.
        PickObjControls.Add(LinkComponentFunction.ShowGridMode, New CxLinkComponent(New System.Windows.Forms.Button, Me.GetPropertyName(LinkComponentFunction.ShowGridMode)))
        PickObjControls.Add(LinkComponentFunction.ShowORTHOMODE, New CxLinkComponent(New System.Windows.Forms.Button, Me.GetPropertyName(LinkComponentFunction.ShowORTHOMODE)))
        PickObjControls.Add(LinkComponentFunction.ShowOSMODE, New CxLinkComponent(New System.Windows.Forms.Button, Me.GetPropertyName(LinkComponentFunction.ShowOSMODE)))
        PickObjControls.Add(LinkComponentFunction.ShowPoloarTracee, New CxLinkComponent(New System.Windows.Forms.Button, Me.GetPropertyName(LinkComponentFunction.ShowPoloarTracee)))
    End Sub

    Public Sub AddLinkComponent(func As LinkComponentFunction, c As System.ComponentModel.Component)
        ' func must be one of the four keys added in the constructor. Any other value throws
        ' KeyNotFoundException.
        PickObjControls(func).Component = c
    End Sub

    ''' <summary>
    ''' A second Shield keeps the values saved by the first. Example: grid on, Shield saves True,
    ''' Shield again keeps True, and ReShield then sets True.
    ''' </summary>
    Public Sub Shield()
        For Each c As CxLinkComponent In PickObjControls.Values
            Dim pro As System.Reflection.PropertyInfo
            pro = Me.GetType.GetProperty(c.PropertyName)
            Dim val = pro.GetValue(Me, Nothing)
            If c.IsDefault = False Then
                c.IsDefault = True
                c.DefaultValue = val
            End If
            ' Setting through the property also pushes the value into the drawing.
            pro.SetValue(Me, False, Nothing)
            c.Enable = False
        Next
    End Sub

    ''' <summary>
    ''' Only entries saved by Shield are restored, so a second ReShield does nothing.
    ''' </summary>
    Public Sub ReShield()
        For Each c As CxLinkComponent In PickObjControls.Values
            If c.IsDefault = False Then
                Continue For
            End If

            Dim pro As System.Reflection.PropertyInfo = Me.GetType.GetProperty(c.PropertyName)
            pro.SetValue(Me, c.DefaultValue, Nothing)
            c.IsDefault = False
            c.Enable = True
        Next
    End Sub

    ''' <summary>
    ''' Any other value returns Nothing, and GetProperty(Nothing) throws ArgumentNullException.
    ''' </summary>
    Private Function GetPropertyName(func As LinkComponentFunction) As String
        Select Case func
            Case LinkComponentFunction.ShowGridMode
                Return "ShowGridMode"
            Case LinkComponentFunction.ShowORTHOMODE
                Return "ShowORTHOMODE"
            Case LinkComponentFunction.ShowOSMODE
                Return "ShowOSMODE"
            Case LinkComponentFunction.ShowPoloarTracee
                Return "ShowPoloarTracee"
        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Grid and polar state are cached here rather than read back, so changes made inside the
    ''' drawing do not reach these getters. ORTHOMODE and OSMODE are read live.
    ''' </summary>
    Private _ShowGridMode As Boolean
    Public Property ShowGridMode() As Boolean
        Get
            Return _ShowGridMode
        End Get
        Set(ByVal value As Boolean)
            Call MxCustomMethod.SetGridMode(MxDraw, value)
            _ShowGridMode = value
        End Set
    End Property

    Private _ShowPoloarTracee As Boolean
    Public Property ShowPoloarTracee() As Boolean
        Get
            Return _ShowPoloarTracee
        End Get
        Set(ByVal value As Boolean)
            Call MxCustomMethod.SetPoloarTracee(MxDraw, value)
            _ShowPoloarTracee = value
        End Set
    End Property

    Public Property ShowORTHOMODE() As Boolean
        Get
            Dim val As Boolean = MxCadSystemVar.GetBlnSysVar(MxDraw, MxCadSystemVar.MxblnSysVarName.ORTHOMODE)
            Return val
        End Get
        Set(ByVal value As Boolean)
            MxCadSystemVar.SetBlnSysVar(MxDraw, MxCadSystemVar.MxblnSysVarName.ORTHOMODE, value)
        End Set
    End Property

    Public Property ShowOSMODE() As Boolean
        Get
            Dim val As Boolean = MxCadSystemVar.GetBlnSysVar(MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE)
            Return val
        End Get
        Set(ByVal value As Boolean)
            MxCadSystemVar.SetBlnSysVar(MxDraw, MxCadSystemVar.MxblnSysVarName.OSMODE, value)

            ' The Boolean write comes first and 5031 second, so the drawing ends with 5031.
            If value = True Then
                MxDraw.SetSysVarLong("OSMODE", 5031)
            End If
        End Set
    End Property

End Class

''' <summary>
''' Visible and Enabled go through reflection. A component without them gets Nothing from
''' GetProperty and fails on use.
''' </summary>
Public Class CxLinkComponent
    Public Component As System.ComponentModel.Component
    Public Sub New(c As System.ComponentModel.Component, proName As String)
        Component = c
        _PropertyName = proName
    End Sub

    ''' <summary>
    ''' This constructor leaves PropertyName as Nothing, so such an entry must never reach Shield.
    ''' </summary>
    Public Sub New(c As System.ComponentModel.Component)
        Component = c
    End Sub

    Public Property Visible() As Boolean
        Get
            Dim p = Me.Component.GetType().GetProperty("Visible")
            Return p.GetValue(Component, Nothing)
        End Get
        Set(ByVal value As Boolean)
            Dim p = Me.Component.GetType().GetProperty("Visible")
            p.SetValue(Component, value, Nothing)
        End Set
    End Property

    Public Property Enable() As Boolean
        Get
            Dim p = Me.Component.GetType().GetProperty("Enabled")
            Return p.GetValue(Component, Nothing)
        End Get
        Set(ByVal value As Boolean)
            Dim p = Me.Component.GetType().GetProperty("Enabled")
            p.SetValue(Component, value, Nothing)
        End Set
    End Property

    Private _PropertyName As String
    Public ReadOnly Property PropertyName As String
        Get
            Return _PropertyName
        End Get
    End Property

    Public Property IsDefault As Boolean
    Public Property DefaultValue As Object
End Class
