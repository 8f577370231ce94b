' Written for 008: the two question windows its drawing code opens. Tip asks whether to go on with a
' changed or missing outline and keeps the answer in DrawParam (IsYes, and IsIgnore for "do not ask
' again"), which DLJCHandle and PoleHandle read after ShowDialog. ChangeValueTip asks whether to make
' new columns from the drawing and keeps the answer in isYes.
Namespace CxFmLib

    Public Class Tip
        Inherits Form

        Friend ReadOnly Label1 As New Label With {.Dock = DockStyle.Top, .Height = 60, .TextAlign = System.Drawing.ContentAlignment.MiddleLeft}
        Private ReadOnly mIgnore As New CheckBox With {.Text = "不再提示", .Dock = DockStyle.Top}
        Private ReadOnly mYes As New Button With {.Text = "是", .Dock = DockStyle.Left, .DialogResult = DialogResult.Yes}
        Private ReadOnly mNo As New Button With {.Text = "否", .Dock = DockStyle.Right, .DialogResult = DialogResult.No}

        Public Sub New()
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
            buttons.Controls.Add(mYes)
            buttons.Controls.Add(mNo)
            Controls.Add(mIgnore)
            Controls.Add(Label1)
            Controls.Add(buttons)
            Text = "提示"
            Size = New Size(360, 170)
            StartPosition = FormStartPosition.CenterParent
            AcceptButton = mYes
            CancelButton = mNo
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            m_UiM.DrawParam.IsYes = (DialogResult = DialogResult.Yes)
            m_UiM.DrawParam.IsIgnore = mIgnore.Checked
            MyBase.OnFormClosed(e)
        End Sub
    End Class

    Public Class ChangeValueTip
        Inherits Form

        Friend ReadOnly Label2 As New Label With {.Dock = DockStyle.Fill, .TextAlign = System.Drawing.ContentAlignment.MiddleLeft}
        ''' <summary>The user chose to make the new columns.</summary>
        Public isYes As Boolean
        Private ReadOnly mYes As New Button With {.Text = "是", .Dock = DockStyle.Left, .DialogResult = DialogResult.Yes}
        Private ReadOnly mNo As New Button With {.Text = "否", .Dock = DockStyle.Right, .DialogResult = DialogResult.No}

        Public Sub New()
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
            buttons.Controls.Add(mYes)
            buttons.Controls.Add(mNo)
            Controls.Add(Label2)
            Controls.Add(buttons)
            Text = "提示"
            Size = New Size(380, 170)
            StartPosition = FormStartPosition.CenterParent
            AcceptButton = mYes
            CancelButton = mNo
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            isYes = (DialogResult = DialogResult.Yes)
            MyBase.OnFormClosed(e)
        End Sub
    End Class

End Namespace
