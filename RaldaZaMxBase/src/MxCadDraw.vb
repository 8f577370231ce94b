Imports System.Windows.Forms
Imports AxMxDrawXLib
Imports MxDrawXLib

''' <summary>
''' One drawing control with what the commands of this library need around it: the window it
''' lives in, the dynamic-input box, the command manager, the linked toggles and the keyboard
''' and mouse hooks routed to it while it runs a command.
''' </summary>
Public Class MxCadDraw

    Public Event HookKeyEvent(e As Hook.HookKeyEventArgs)
    Public Event HookMouseEvent(e As Hook.HookMouseEventArgs)

    Private ReadOnly _MxDraw As AxMxDrawX
    Private ReadOnly _DynInput As DynInput
    Private ReadOnly _ExcuteCmdMgr As New Command.ExcuteCmdManager()
    Private ReadOnly _MangerLinkComponet As MangerLinkComponet
    Private ReadOnly _PickObjControls As New List(Of CxLinkComponent)
    Private _DynPreviousInputPoint As MxDrawPoint

    Public Sub New()
        _MxDraw = New AxMxDrawX()
        _MxDraw.Dock = DockStyle.Fill
        _DynInput = New DynInput()
        _MangerLinkComponet = New MangerLinkComponet(_MxDraw)
        IsBoundingsEvent = True
    End Sub

    Public ReadOnly Property MxDraw As AxMxDrawX
        Get
            Return _MxDraw
        End Get
    End Property

    ''' <summary>The form holding the control; set by SetParentControl.</summary>
    Public Property MainForm As Form

    Public ReadOnly Property DynInput As DynInput
        Get
            Return _DynInput
        End Get
    End Property

    Public ReadOnly Property ExcuteCmdMgr As Command.ExcuteCmdManager
        Get
            Return _ExcuteCmdMgr
        End Get
    End Property

    Public ReadOnly Property MangerLinkComponet As MangerLinkComponet
        Get
            Return _MangerLinkComponet
        End Get
    End Property

    ''' <summary>Components that are disabled while an entity pick runs.</summary>
    Public ReadOnly Property PickObjControls As List(Of CxLinkComponent)
        Get
            Return _PickObjControls
        End Get
    End Property

    ''' <summary>True while one of this library's picks or commands is running on the control.</summary>
    Public Property IsRuningCommand As Boolean

    ''' <summary>When True (the default), SetParentControl routes the form's keyboard and mouse hooks here.</summary>
    Public Property IsBoundingsEvent As Boolean

    ''' <summary>Last cursor position seen by a point pick's preview.</summary>
    Public Property DynPt As MxDrawPoint

    ''' <summary>The last picked point; the control uses it as the base of the next input. Nothing clears it.</summary>
    Public Property DynPreviousInputPoint As MxDrawPoint
        Get
            Return _DynPreviousInputPoint
        End Get
        Set(value As MxDrawPoint)
            _DynPreviousInputPoint = value
            If value Is Nothing Then
                MxCustomMethod.ClearPreviousInputPoint(_MxDraw)
            Else
                MxCustomMethod.SetPreviousInputPoint(_MxDraw, value)
            End If
        End Set
    End Property

    Public Property ShowToolBars As Boolean
        Get
            Return _MxDraw.ShowToolBars
        End Get
        Set(value As Boolean)
            _MxDraw.ShowToolBars = value
        End Set
    End Property

    Public Property ShowStatusBar As Boolean
        Get
            Return _MxDraw.ShowStatusBar
        End Get
        Set(value As Boolean)
            _MxDraw.ShowStatusBar = value
        End Set
    End Property

    ''' <summary>Puts the control (and the input box over it) into parent, filling it.</summary>
    Public Sub SetParentControl(parent As Control)
        parent.Controls.Add(_MxDraw)
        parent.Controls.Add(_DynInput.InputBox)
        _DynInput.InputBox.BringToFront()
        MainForm = If(TryCast(parent, Form), parent.FindForm())
        If IsBoundingsEvent Then FormCadHookManager.AddCadObj(Me)
    End Sub

    ''' <summary>Starts a new undo step: what follows is undone separately from what came before.</summary>
    Public Sub NewStep()
        MxCustomMethod.UndoMark(_MxDraw)
    End Sub

    Public Function CreateMxEntity(entity As MxDrawEntity) As MxEntity
        Return New MxEntity(Me, entity)
    End Function

    Public Function DrawEntity(entity As MxDrawEntity) As Long
        Return _MxDraw.DrawEntity(entity)
    End Function

    Public Function DrawCircle(center As MxDrawPoint, radius As Double) As Long
        Return _MxDraw.DrawCircle(center.x, center.y, radius)
    End Function

    ''' <summary>Raises HookKeyEvent; called by the hook manager for a key pressed during a command.</summary>
    Public Sub HookKeyDelegate(e As Hook.HookKeyEventArgs)
        RaiseEvent HookKeyEvent(e)
    End Sub

    ''' <summary>Raises HookMouseEvent; called by the hook manager for mouse input during a command.</summary>
    Public Sub HookMouseDelegate(e As Hook.HookMouseEventArgs)
        RaiseEvent HookMouseEvent(e)
    End Sub

End Class
