using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// TipDialog 使用的提示窗体：摘要（粗体）、可选的描述、图标、按钮组和可选的帮助按钮。
    /// 每次 ShowDialog 重新设置内容，所以一个实例可以反复使用。
    /// </summary>
    internal class TipDialogForm : Form
    {
        private readonly PictureBox picIcon;
        private readonly Label lblSummarize;
        private readonly Label lblDescription;
        private readonly FlowLayoutPanel pnlButtons;
        private TipDialogResult _result;

        public TipDialogForm()
        {
            picIcon = new PictureBox { Location = new Point(12, 12), Size = new Size(32, 32), SizeMode = PictureBoxSizeMode.CenterImage };
            lblSummarize = new Label { Location = new Point(56, 12), AutoSize = true, MaximumSize = new Size(420, 0) };
            lblSummarize.Font = new Font(Font, FontStyle.Bold);
            lblDescription = new Label { AutoSize = true, MaximumSize = new Size(420, 0) };
            pnlButtons = new FlowLayoutPanel
            {
                Dock = DockStyle.Bottom,
                FlowDirection = FlowDirection.RightToLeft,
                Height = 40,
                Padding = new Padding(6)
            };

            Text = "提示";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(picIcon);
            Controls.Add(lblSummarize);
            Controls.Add(lblDescription);
            Controls.Add(pnlButtons);
        }

        public TipDialogResult ShowDialog(string summarizeText, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, "", TipMessageButtons.OK, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, TipMessageButtons buttons, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, "", buttons, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, "", buttons, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, string description, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, description, TipMessageButtons.OK, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, string description, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, description, TipMessageButtons.OK, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, string description, TipMessageButtons buttons, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, description, buttons, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(string summarizeText, string description, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(null, summarizeText, description, buttons, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, "", TipMessageButtons.OK, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, "", TipMessageButtons.OK, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, description, TipMessageButtons.OK, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, TipMessageButtons buttons, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, "", buttons, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, "", buttons, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, TipMessageButtons buttons, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, description, buttons, TipMessageIcon.None, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, description, TipMessageButtons.OK, icon, showHelpButton);
        }

        public TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton)
        {
            return ShowTip(owner, summarizeText, description, buttons, icon, showHelpButton);
        }

        /// <summary>
        /// 设置内容并以模式窗体显示。关闭框（或 Esc）关闭时，若有"取消"按钮则结果为 Cancel，否则为 None。
        /// </summary>
        private TipDialogResult ShowTip(IWin32Window owner, string summarizeText, string description,
            TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton)
        {
            Icon systemIcon = GetSystemIcon(icon);
            picIcon.Image = systemIcon == null ? null : systemIcon.ToBitmap();
            picIcon.Visible = systemIcon != null;
            int left = systemIcon == null ? 12 : 56;

            lblSummarize.Left = left;
            lblSummarize.Text = summarizeText ?? "";
            lblDescription.Text = description ?? "";
            bool hasDescription = !string.IsNullOrEmpty(description);
            lblDescription.Visible = hasDescription;
            lblDescription.Location = new Point(left, lblSummarize.Bottom + 8);

            TipDialogResult[] results = GetButtonResults(buttons);
            _result = Array.IndexOf(results, TipDialogResult.Cancel) >= 0 ? TipDialogResult.Cancel : TipDialogResult.None;
            pnlButtons.Controls.Clear();
            AcceptButton = null;
            CancelButton = null;
            // RightToLeft 排列，所以倒序加入后按钮从左到右为 results 的顺序，帮助按钮在最右
            if (showHelpButton) pnlButtons.Controls.Add(CreateButton(TipDialogResult.Help));
            for (int i = results.Length - 1; i >= 0; i--)
            {
                Button btn = CreateButton(results[i]);
                pnlButtons.Controls.Add(btn);
                if (i == 0) AcceptButton = btn;
                if (results[i] == TipDialogResult.Cancel) CancelButton = btn;
            }

            // Visible reads false until the form is shown, so the flags above decide the layout
            int textBottom = hasDescription ? lblDescription.Bottom : lblSummarize.Bottom;
            int contentWidth = Math.Max(lblSummarize.Right, hasDescription ? lblDescription.Right : 0);
            int buttonsWidth = (results.Length + (showHelpButton ? 1 : 0)) * 87 + 12;
            ClientSize = new Size(Math.Max(Math.Max(contentWidth + 12, buttonsWidth), 240),
                Math.Max(textBottom, systemIcon != null ? picIcon.Bottom : 0) + 12 + pnlButtons.Height);

            StartPosition = owner == null ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent;
            if (owner == null) base.ShowDialog();
            else base.ShowDialog(owner);
            return _result;
        }

        private Button CreateButton(TipDialogResult result)
        {
            Button btn = new Button { Text = GetButtonText(result), Size = new Size(75, 23), Tag = result };
            btn.Click += Button_Click;
            return btn;
        }

        private void Button_Click(object sender, EventArgs e)
        {
            _result = (TipDialogResult)((Button)sender).Tag;
            Close();
        }

        private static TipDialogResult[] GetButtonResults(TipMessageButtons buttons)
        {
            switch (buttons)
            {
                case TipMessageButtons.OKCancel: return new[] { TipDialogResult.OK, TipDialogResult.Cancel };
                case TipMessageButtons.AbortRetryIgnore: return new[] { TipDialogResult.Abort, TipDialogResult.Retry, TipDialogResult.Ignore };
                case TipMessageButtons.YesNoCancel: return new[] { TipDialogResult.Yes, TipDialogResult.No, TipDialogResult.Cancel };
                case TipMessageButtons.YesNo: return new[] { TipDialogResult.Yes, TipDialogResult.No };
                case TipMessageButtons.RetryCancel: return new[] { TipDialogResult.Retry, TipDialogResult.Cancel };
                case TipMessageButtons.ContinueCancel: return new[] { TipDialogResult.Continue, TipDialogResult.Cancel };
                case TipMessageButtons.ContinueAbort: return new[] { TipDialogResult.Continue, TipDialogResult.Abort };
                default: return new[] { TipDialogResult.OK };
            }
        }

        private static readonly Dictionary<TipDialogResult, string> dicButtonText = new Dictionary<TipDialogResult, string>()
        {
            { TipDialogResult.OK, "确定" },
            { TipDialogResult.Cancel, "取消" },
            { TipDialogResult.Abort, "中止" },
            { TipDialogResult.Retry, "重试" },
            { TipDialogResult.Ignore, "忽略" },
            { TipDialogResult.Yes, "是" },
            { TipDialogResult.No, "否" },
            { TipDialogResult.Continue, "继续" },
            { TipDialogResult.Help, "帮助" },
        };

        private static string GetButtonText(TipDialogResult result)
        {
            return dicButtonText[result];
        }

        private static Icon GetSystemIcon(TipMessageIcon icon)
        {
            switch (icon)
            {
                case TipMessageIcon.Help:
                case TipMessageIcon.Question: return SystemIcons.Question;
                case TipMessageIcon.Exclamation:
                case TipMessageIcon.Warning: return SystemIcons.Warning;
                case TipMessageIcon.Stop:
                case TipMessageIcon.Error: return SystemIcons.Error;
                case TipMessageIcon.Information:
                case TipMessageIcon.LightBulb: return SystemIcons.Information;
                default: return null;
            }
        }
    }
}
