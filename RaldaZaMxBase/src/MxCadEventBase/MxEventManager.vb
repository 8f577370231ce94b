' Routes the drawing control's events to the interaction object that is currently bound, and
' manages three things around it: swapping that object, a tooltip label that follows the cursor,
' and an undo/redo history of entities for each command. A binding starts by running the object's
' command id. From then on, command-start, implement, dynamic-draw, mouse, key and selection
' callbacks are forwarded only while an object is bound. When the bound command ends, a 20 ms
' timer defers the completion work: the object's CommandRuned, the CommandExecuted event, and
' activation of any object that SetCadEvent queued while a command was running. Entities reported
' during a command are grouped into undo batches; undo hides a batch and moves it to redo, and
' redo shows it again.
Imports System.Linq
Imports RaldaZa.MxBase.MxCadEventBase

Namespace MxCadEventBase

    Public Class MxEventManager


        ''' <summary>
        ''' 指示命令是否正在请求
        ''' </summary>
        Public ReadOnly Property IsCommandRunning() As Boolean
            Get
                ' Counts as running either when the control reports a command, or when the bound
                ' object is a Form that is currently shown.
                If MxCustomMethod.IsCommandRunning(MxCadObj, "") OrElse (Me._activeCadEventObj IsNot Nothing AndAlso TypeOf (Me._activeCadEventObj) Is System.Windows.Forms.Form AndAlso DirectCast(Me._activeCadEventObj, System.Windows.Forms.Form).Visible) Then Return True
                Return False
            End Get
        End Property

        Public Event CommandExecuting(ByVal sender As Object, ByVal e As EventArgs)

        Public Event CommandExecuted(ByVal sender As Object, ByVal e As EventArgs)

        Public Event SetedNewCadEvent(ByVal sender As Object, ByVal e As EventArgs)

        Public Event SetProgress(ByVal sender As Object, ByVal e As EventArg.MxSetProgressEventArgs)

        Public Event StopProgress(ByVal sender As Object, ByVal e As EventArgs)


        ''' <summary>
        ''' 指示是否命令已退出但是尚未执行下个命令
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property IsInNextCommand() As Boolean
            Get
                ' True only between SetCadEvent queueing an object during a running command and
                ' the timer tick that activates it.
                Return If(Me.nextEventObj Is Nothing, False, True)
            End Get
        End Property
        ''' <summary>
        ''' The object waiting to replace the active one; it is set only when SetCadEvent finds a
        ''' command running.
        ''' </summary>
        Private nextEventObj As IMxCadEvent

        ''' <summary>
        ''' 指示是否已打开动态输入
        ''' </summary>
        Public Property IsOpenDYN() As Boolean
            Get
                Return Me._isOpenDYN
            End Get
            Set(ByVal Value As Boolean)
                ' Setting the same value does nothing, so the label's z-order is changed only on a
                ' real switch.
                If Value = Me._isOpenDYN Then Return

                Me._isOpenDYN = Value
                If (Value) Then '当打开动态输入时隐藏label
                    Me.lblTooltip.Visible = False
                    ' While dynamic input is on, the label is hidden and its child index is set to
                    ' 100, which moves it toward the back of its siblings; index 0 brings it back
                    ' to the front.
                    Me._mxCadObj.Parent.Controls.SetChildIndex(Me.lblTooltip, 100)
                Else
                    Me.lblTooltip.Visible = True
                    Me._mxCadObj.Parent.Controls.SetChildIndex(Me.lblTooltip, 0)
                End If
            End Set
        End Property
        Private _isOpenDYN As Boolean = False

        ''' <summary>
        ''' 事件管理的MxCad控件
        ''' </summary>
        Public ReadOnly Property MxCadObj() As AxMxDrawXLib.AxMxDrawX
            Get
                Return Me._mxCadObj
            End Get
        End Property


        ''' <summary>
        ''' MxCad事件输出命令后被MxCad调用的控件
        ''' </summary>
        Public ReadOnly Property MxCadTopParent() As Windows.Forms.Control
            Get
                Return Me._mxCadTopParent
            End Get
        End Property

        ''' <summary>
        ''' 指示最近使用绑定的事件
        ''' </summary>
        Public ReadOnly Property ActiveCadEventObj() As IMxCadEvent
            Get
                Return Me._activeCadEventObj
            End Get
        End Property

        Sub New(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX)
            ' Everything below dereferences the control and its Parent, so the control must
            ' already sit inside a container.
            If mxCadObj Is Nothing Then Throw New System.Exception("构造函数参数""cadObj""不能Nothing(C#为null)！")

            Me._mxCadObj = mxCadObj

            ' Sets the delay between CommandEnded and the completion work in tmrCommandEnd_Tick.
            Me.tmrCommandEnd.Interval = 20

            Me.lblTooltip.Visible = False
            Me.lblTooltip.AutoSize = True
            Me.lblTooltip.ForeColor = Drawing.Color.FromArgb(199, 199, 220)
            Me.lblTooltip.BackColor = Drawing.Color.FromArgb(22, 20, 87)
            Me.lblTooltip.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            ' The label is placed in the control's parent, not in the control, so that MouseEvent
            ' can position it in the parent's client coordinates.
            Me._mxCadObj.Parent.Controls.Add(Me.lblTooltip)
            Me._mxCadObj.Parent.Controls.SetChildIndex(Me.lblTooltip, 0)


            ' Walks up the parents and stops at the first Form; if there is none, it stops at the
            ' topmost control.
            Dim p As System.Windows.Forms.Control = mxCadObj.Parent
            While Not TypeOf p Is System.Windows.Forms.Form AndAlso p.Parent IsNot Nothing
                p = p.Parent
            End While
            Me._mxCadTopParent = p

            ' These handlers are Overridable, so a subclass can change how it reacts to each
            ' control event.
            AddHandler Me._mxCadObj.CommandWillStart, AddressOf Me.CommandWillStart
            AddHandler Me._mxCadObj.ImplementCommandEvent, AddressOf ImplementCommandEvent
            AddHandler Me._mxCadObj.DynWorldDraw, AddressOf DynWorldDraw
            AddHandler Me._mxCadObj.MouseEvent, AddressOf MouseEvent
            AddHandler Me._mxCadObj.MxKeyDown, AddressOf MxKeyDown
            AddHandler Me._mxCadObj.CommandEnded, AddressOf CommandEnded
            AddHandler Me._mxCadObj.SelectModified, AddressOf SelectModified
        End Sub

        Public Sub SetCadEvent(ByVal eventObj As IMxCadEvent)
            ' Rebinding the object that is already active does not dispose it; its command is
            ' simply issued again.
            If Me._activeCadEventObj IsNot Nothing AndAlso Me._activeCadEventObj.Equals(eventObj) Then
                Me._mxCadObj.DoCommand(eventObj.CommandId)
                Return
            End If

            Me._mxCadObj.MakeCurrentOcx()
            ' Passing Nothing clears only the queued object; the active object stays bound and is
            ' not disposed.
            If eventObj Is Nothing Then 'null则释放原事件解除绑定
                Me.nextEventObj = Nothing
            Else
                If eventObj.IsDisposed Then Throw New Exception("已释放释放的MxCAD事件类不能与MxCAD事件管理器重新关联！")
                If Me._activeCadEventObj Is Nothing Then '释放当前事件绑定新事件
                    Me._activeCadEventObj = eventObj
                    Me._mxCadObj.DoCommand(eventObj.CommandId)
                Else
                    ' A running command cannot be replaced directly: it is stopped, and the new
                    ' object waits in nextEventObj until the timer tick swaps it in.
                    If MxCustomMethod.IsCommandRunning(MxCadObj, "") Then '假如MxCad出于命令内部则记录下一个命令后停止命令回调绑定

                        Me._mxCadObj.StopAllCommand()
                        Me.nextEventObj = eventObj
                    Else
                        '释放原事件
                        Me._activeCadEventObj.MxDispose()
                        Me._activeCadEventObj = eventObj '绑定新事件
                        Me._mxCadObj.DoCommand(eventObj.CommandId)
                    End If
                End If
            End If

            ' Raised on every path except the early return for the same object, including the
            ' Nothing and queued cases.
            RaiseEvent SetedNewCadEvent(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' 用于设置cad窗体进度条显示的内容
        ''' </summary>
        ''' <param name="caption">进度条标题</param>
        ''' <param name="description"></param>
        ''' <remarks></remarks>
        Public Sub OnSetProgress(ByVal caption As String, ByVal description As String)
            RaiseEvent SetProgress(Me, New EventArg.MxSetProgressEventArgs(caption, description))
        End Sub

        Public Sub OnStopProgress()
            RaiseEvent StopProgress(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' 停止当前cad正在执行的命令
        ''' </summary>
        Public Overridable Sub StopCommand()
            ' CommandExecuted is raised only when an object was bound. The queued object, if any,
            ' is left in place.
            If Me.ActiveCadEventObj IsNot Nothing Then
                RaiseEvent CommandExecuted(Me, New EventArgs)
                Me.ActiveCadEventObj.MxDispose() '释放事件
            End If
            If Me.IsCommandRunning Then Me.MxCadObj.StopAllCommand()
            Me._activeCadEventObj = Nothing
            Me.lblTooltip.Visible = False
        End Sub

        ''' <summary>
        ''' 绑定下一个事件到MxCad
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub ActiveNextCadEvent()
            ' Because _activeCadEventObj is WithEvents, this assignment also moves the
            ' TipMsgChanged subscription to the new object.
            Me._activeCadEventObj = Me.nextEventObj
            Me.nextEventObj = Nothing
            ' The swapped-in object is started with command 32767, not with its own CommandId.
            If Me._activeCadEventObj IsNot Nothing Then Me._mxCadObj.DoCommand(32767) '执行结束命令
        End Sub
        '指示是否允许更改
        Protected Overridable Sub CommandWillStart(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CommandWillStartEvent)
            ' Starting a command disposes and unbinds the active object, unless the command is one
            ' of the names listed below.
            If Me._activeCadEventObj Is Nothing Then Return
            If e.sCmdName = "IntelliSel" OrElse e.sCmdName = "MXOCXSYS_CommandInImp" OrElse e.sCmdName = "GridEdit" Then Return '假如点击智能选择或插件导出则不退出命令
            ' Both spellings of the implement command are checked, because this comparison is
            ' case-sensitive.
            If e.sCmdName = "MXOCXSYS_ImpMxDrawXCommand" OrElse e.sCmdName = "MXOCXSYS_IMPMXDRAWXCOMMAND" Then
                Return
            Else
                Me._activeCadEventObj.MxDispose() '释放事件
                Me._activeCadEventObj = Nothing
            End If
        End Sub

        Protected Overridable Sub ImplementCommandEvent(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_ImplementCommandEventEvent)
            If Me._activeCadEventObj Is Nothing Then Return
            ' CommandExecuting is raised before the object handles the callback, once per
            ' ImplementCommandEvent call.
            RaiseEvent CommandExecuting(Me, New EventArgs)

            Me._activeCadEventObj.ImplementCommandEvent(e)

            ' A positive command id wipes the undo and redo history. Redo entities are erased,
            ' while undo entities stay in the drawing.
            If e.iCommandId > 0 Then ClearCommandUndoData() '当上个命令执行成功后，使用clear，因为会执行至少两次所以不用再执行start
        End Sub
        Protected Overridable Sub DynWorldDraw(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_DynWorldDrawEvent)
            If Me._activeCadEventObj Is Nothing Then Return
            Me._activeCadEventObj.DynWorldDraw(e)
        End Sub

        Protected Overridable Sub MouseEvent(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_MouseEventEvent)
            If Me._activeCadEventObj Is Nothing Then Return
            ' Only type-1 mouse events move the tooltip. The label is placed 15 pixels right of
            ' and below the cursor's screen point, after converting document to screen to
            ' parent-client coordinates; e.g. screen (400, 300) puts the label at the client point
            ' for (415, 315).
            If e.lType = 1 Then
                If Me.lblTooltip.Visible AndAlso Not Me.IsOpenDYN AndAlso Me.lblTooltip.Text.Length > 0 Then
                    Dim scrPt As MxDrawXLib.MxDrawPoint = Me._mxCadObj.DocToScreenCoord(e.dX, e.dY)
                    Me.lblTooltip.Location = Me.MxCadObj.Parent.PointToClient(New Drawing.Point(CInt(scrPt.x + 15), CInt(scrPt.y + 15)))
                End If
            End If
            ' Every mouse event is forwarded, whether or not the tooltip moved.
            Me._activeCadEventObj.MouseEvent(e)
        End Sub

        Protected Overridable Sub MxKeyDown(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_MxKeyDownEvent)
            If Me._activeCadEventObj IsNot Nothing Then
                Me._activeCadEventObj.KeyDown(e.lVk)
            End If
        End Sub

        Protected Overridable Sub SelectModified(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_SelectModifiedEvent)
            If Me._activeCadEventObj Is Nothing Then Return
            Me._activeCadEventObj.SelectModified(e)
        End Sub

        Protected Overridable Sub CommandEnded(ByVal sender As Object, ByVal e As AxMxDrawXLib._DMxDrawXEvents_CommandEndedEvent)
            '命令完成
            If Me._activeCadEventObj Is Nothing Then Return
            ' Only the end of the implement command starts the deferred completion; other command
            ' ends are ignored.
            If e.sCmdName = "MXOCXSYS_IMPMXDRAWXCOMMAND" OrElse e.sCmdName = "MXOCXSYS_ImpMxDrawXCommand" Then
                Me.tmrCommandEnd.Enabled = True
            End If
        End Sub

        Private Sub tmrCommandEnd_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCommandEnd.Tick
            ' Disabled first, so each CommandEnded produces exactly one tick.
            Me.tmrCommandEnd.Enabled = False

            '检查事件是否已引发之前的外部事件引发dispose
            If Me._activeCadEventObj IsNot Nothing AndAlso Not Me._activeCadEventObj.IsDisposed Then
                ' The check skips objects already disposed by an earlier handler, for example
                ' CommandWillStart.
                Me._activeCadEventObj.CommandRuned() '调用命令引发后的函数
            End If

            ' Raised even if the active object was unbound or disposed before the tick.
            RaiseEvent CommandExecuted(Me, New EventArgs)

            ' The old object is disposed here, just before the queued one replaces it.
            If Me.IsInNextCommand Then
                Me._activeCadEventObj.MxDispose()
                Me.ActiveNextCadEvent()
            End If

            '隐藏控件
            Me.lblTooltip.Text = ""
            ' Clearing the text keeps MouseEvent from moving the label until a new tip message
            ' arrives.
            Me.lblTooltip.Visible = False
        End Sub

        ''' <summary>
        ''' tooltip标签
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly lblTooltip As New System.Windows.Forms.Label
        ''' <summary>
        ''' 命令执行完成时更新tooltip
        ''' </summary>
        ''' <remarks></remarks>
        Private WithEvents tmrCommandEnd As New System.Windows.Forms.Timer

        ''' <summary>
        ''' Runs for whichever object is currently in _activeCadEventObj; an empty or null message
        ''' hides the label.
        ''' </summary>
        Private Sub activeCadEventObj_TipMsgChanged(ByVal sender As System.Object, ByVal e As MxBase.EventArg.TipMsgChangedEventArgs) Handles _activeCadEventObj.TipMsgChanged
            Me.lblTooltip.Text = e.NewTipMsg
            Me.lblTooltip.Visible = String.IsNullOrEmpty(e.NewTipMsg) = False
        End Sub

        Private ReadOnly _mxCadTopParent As Windows.Forms.Control
        Private ReadOnly _mxCadObj As AxMxDrawXLib.AxMxDrawX
        ''' <summary>
        ''' WithEvents makes every assignment to this field rewire activeCadEventObj_TipMsgChanged
        ''' to the new object.
        ''' </summary>
        Private WithEvents _activeCadEventObj As IMxCadEvent

        ''' <summary>
        ''' 添加创建或修改的实体到可撤消实体堆栈,会自动设置DoObjectId且隐藏实体
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AddUndoEntityOnCommand(ByVal ParamArray mxEntities() As MxDrawXLib.MxDrawEntity)
            ' Forwards to the IEnumerable overload, so one call becomes at most one undo batch.
            Me.AddUndoEntityOnCommand(mxEntities.ToList)
        End Sub

        ''' <summary>
        ''' 添加创建或修改的实体到可撤消实体堆栈,会自动设置DoObjectId且隐藏实体
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AddUndoEntityOnCommand(ByVal mxEntities As IEnumerable(Of MxDrawXLib.IMxDrawEntity))
            ' Entities are recorded only while a command is running and an object is bound; at
            ' other times the call does nothing.
            If Not MxCustomMethod.IsCommandRunning(MxCadObj, "") OrElse Me._activeCadEventObj Is Nothing Then Return

            Dim adds As New List(Of MxDrawXLib.IMxDrawEntity)
            For Each entity In mxEntities
                ' Null entries and IDs already recorded since the last clear are skipped. Calling
                ' with A and B, then with A again, pushes one batch [A, B], and the second call
                ' changes nothing, not even the redo stack.
                If entity Is Nothing OrElse Me.hashDoDrawEntityId.Contains(entity.ObjectID) Then Continue For
                adds.Add(entity)
                Me.hashDoDrawEntityId.Add(entity.ObjectID)
            Next

            ' Only a non-empty batch starts a new history branch, and doing so erases everything
            ' waiting to be redone.
            If adds.Count > 0 Then
                Me.AddEntityToUndoStack(adds) '添加新实体到可撤销实体，会修改DoObjectId为-1
                Me.ClearRedoData(Me.stkRedoDrawEntities) '清除redo数据
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the stack is empty; otherwise it hides the most recent batch, moves
        ''' it to redo and returns its entities.
        ''' </summary>
        Public Overridable Function UndoOnCommand() As MxDrawXLib.MxDrawEntity()
            If Me.stkUndoDrawEntity.Count = 0 Then Return Nothing
            Dim entities() As MxDrawXLib.IMxDrawEntity = Me.stkUndoDrawEntity.Pop()

            If entities IsNot Nothing Then
                For Each entity In entities
                    entity.Visible = False

                Next

                Me.stkRedoDrawEntities.Push(entities)
                Me.MxCadObj.UpdateDisplay()

                ' The interface array is copied into an array of the concrete entity type for the
                ' caller.
                Dim results(entities.Length - 1) As MxDrawXLib.MxDrawEntity
                entities.CopyTo(results, 0)
                Return results
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Mirrors UndoOnCommand: it shows the most recent redo batch again and moves it back onto
        ''' the undo stack.
        ''' </summary>
        Public Overridable Function RedoOnCommand() As MxDrawXLib.MxDrawEntity()
            If Me.stkRedoDrawEntities.Count = 0 Then Return Nothing
            Dim entities() As MxDrawXLib.IMxDrawEntity = Me.stkRedoDrawEntities.Pop()

            If entities IsNot Nothing Then
                For Each entity In entities
                    entity.Visible = True
                    entity.AssertWriteEnabled()
                Next

                Me.stkUndoDrawEntity.Push(entities)
                Me.MxCadObj.UpdateDisplay()

                Dim results(entities.Length - 1) As MxDrawXLib.MxDrawEntity
                entities.CopyTo(results, 0)
                Return results
            Else
                Return Nothing
            End If
        End Function

        Protected Overridable Sub AddEntityToUndoStack(ByVal mxEntities As IEnumerable(Of MxDrawXLib.IMxDrawEntity))
            ' The batch is pushed as a copied array, so later changes to the caller's sequence do
            ' not change it.
            Me.stkUndoDrawEntity.Push(mxEntities.ToArray())
        End Sub

        ''' <summary>
        ''' Redo batches hold entities hidden by undo, so erasing them here removes them from the
        ''' drawing for good.
        ''' </summary>
        Protected Overridable Sub ClearRedoData(ByVal redoDatas As Stack(Of MxDrawXLib.IMxDrawEntity()))
            For Each data In redoDatas
                For Each entity In data
                    entity.Erase()
                Next
            Next
            redoDatas.Clear()
        End Sub

        Private Sub ClearCommandUndoData()
            ' Undo batches are dropped without erasing, so their entities stay in the drawing as
            ' they are.
            Me.stkUndoDrawEntity.Clear()
            Me.ClearRedoData(Me.stkRedoDrawEntities)
            Me.hashDoDrawEntityId.Clear()

            ' Trimming releases the capacity that was built up during the finished command.
            Me.stkUndoDrawEntity.TrimExcess()
            Me.stkRedoDrawEntities.TrimExcess()
            Me.hashDoDrawEntityId.TrimExcess()
        End Sub

        Private ReadOnly stkUndoDrawEntity As New Stack(Of MxDrawXLib.IMxDrawEntity())
        Private ReadOnly stkRedoDrawEntities As New Stack(Of MxDrawXLib.IMxDrawEntity())
        ''' <summary>
        ''' Object IDs recorded since the last clear. Undo does not remove an ID, so an entity that
        ''' was undone is ignored if it is added again.
        ''' </summary>
        Private ReadOnly hashDoDrawEntityId As New HashSet(Of Long)

    End Class
End Namespace
