using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// TipDialog 包装类
    /// </summary>
    public static class TipDialog
    {
        /// <summary>
        /// 窗体标题
        /// </summary>
        private static string WindowCaption;

        /// <summary>
        /// 提示消息窗体实例（单例）
        /// </summary>
        private static TipDialogForm frmTipMsg = new TipDialogForm();

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, bool showHelpButton = false)
        {
            // All overloads share one form instance. ShowDialog throws InvalidOperationException
            // on a form that is already visible, so a visible instance is closed before it is
            // reused. The same rule applies to every overload below.
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, TipMessageButtons buttons, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, buttons, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, buttons, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, string description, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, description, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, string description, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, description, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, string description, TipMessageButtons buttons, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, description, buttons, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(string summarizeText, string description, TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(summarizeText, description, buttons, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, description, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText,
            TipMessageButtons buttons, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, buttons, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText,
            TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, buttons, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description,
            TipMessageButtons buttons, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, description, buttons, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, description, icon, showHelpButton);
        }

        /// <summary>
        /// 显示提示对话框
        /// </summary>
        /// <param name="owner">所有者窗口</param>
        /// <param name="summarizeText">摘要文字</param>
        /// <param name="description">描述文字</param>
        /// <param name="buttons">Button 控件显示样式</param>
        /// <param name="icon">图标</param>
        /// <param name="showHelpButton">是否显示帮助按钮</param>
        /// <returns></returns>
        public static TipDialogResult ShowDialog(IWin32Window owner, string summarizeText, string description,
            TipMessageButtons buttons, TipMessageIcon icon, bool showHelpButton = false)
        {
            if (frmTipMsg.Visible) frmTipMsg.Close();

            return frmTipMsg.ShowDialog(owner, summarizeText, description, buttons, icon, showHelpButton);
        }

        /// <summary>
        /// 显示定时自动关闭的消息框
        /// </summary>
        /// <param name="timeOut">自动关闭时间（毫秒）</param>
        /// <param name="caption">标题</param>
        /// <param name="content">内容</param>
        public static void ShowMessageBox(
            int timeOut, string caption, string content)
        {
            // Only the latest caption is kept in this static field. Any timer still pending from
            // an earlier call will look for this newer caption when it fires.
            WindowCaption = caption;

            // Start the timer before showing the box, because MessageBox.Show blocks until the box
            // closes. The Windows Forms timer still ticks while the modal box pumps messages on
            // this thread.
            StartTime(timeOut);

            // The caption passed here must match WindowCaption exactly, since the timer finds the
            // box by its window title. If another top-level window has the same title, FindWindow
            // may return that window instead.
            MessageBox.Show(content, caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// 移除 MessageBox
        /// </summary> 
        /// <param name="windowCaption"></param>
        private static void KillMessage(string windowCaption)
        {
            // A null class name matches any top-level window with this exact title, and only the
            // first match is returned. If the user already closed the box, no window is found and
            // nothing is posted.
            IntPtr window = FindWindow(null, windowCaption);
            if (window != IntPtr.Zero)
            {
                // PostMessage queues the message and returns at once. The box then closes as if
                // dismissed, and the blocked Show call returns on this thread.
                PostMessage(window, 0x0010, IntPtr.Zero, IntPtr.Zero);
            }
        }

        /// <summary>
        /// CharSet.Auto picks the Unicode entry points on Windows NT-based systems, so captions
        /// with non-ASCII text match correctly.
        /// </summary>
        [DllImport("User32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);
        [DllImport("User32.dll", CharSet = CharSet.Auto)]
        private static extern int PostMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Must run on the UI thread that then calls MessageBox.Show. The Windows Forms timer only
        /// ticks through that thread's message loop.
        /// </summary>
        private static void StartTime(int timeOut)
        {
            Timer tTemp = new Timer();
            // Interval is in milliseconds, so a timeOut of 3000 closes the box after about three
            // seconds. Windows Forms rejects values below 1 with ArgumentOutOfRangeException, so
            // timeOut must be at least 1.
            tTemp.Interval = timeOut;
            tTemp.Enabled = true;
            // Attaching the handler after enabling is fine here. Ticks are delivered through the
            // message loop, so none can arrive before this method returns.
            tTemp.Tick += new EventHandler(tmrTemp_Tick);
        }

        /// <summary>
        /// Each call to ShowMessageBox creates its own timer, and every timer runs this same
        /// handler.
        /// </summary>
        private static void tmrTemp_Tick(object sender, EventArgs e)
        {
            ((Timer)sender).Enabled = false;
            // The caption is read at tick time, not at start time, so it reflects the most recent
            // ShowMessageBox call.
            KillMessage(WindowCaption);
        }
    }
}
