/*
 * Shows a file in a fixed-size, centred window with no icon, no taskbar entry and no minimise or
 * maximise buttons. Each Show overload points the designer-created wbGif browser control at the
 * given path and builds the caption from the file name. It then opens the form modelessly, either
 * unowned or under the given owner.
 */
using System.IO;
using System.Windows.Forms;

namespace RaldaZa.NetExtension
{
    public partial class GifBrowseForm : Form
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public GifBrowseForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// 在窗体中预览 gif 文件
        /// </summary>
        /// <param name="gifFilePath">gif文件</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal void Show(string gifFilePath)
        {
            wbGif.Navigate(gifFilePath);
            // The caption uses the name without folder or extension: "C:\a\walk.gif" gives
            // "预览：walk（右键刷新、另存文件）".
            this.Text = "预览：" + System.IO.Path.GetFileNameWithoutExtension(gifFilePath) + "（右键刷新、另存文件）";
            // With no arguments this resolves to Form.Show(), not back to this overload, so it
            // does not recurse.
            Show();
        }

        /// <summary>
        /// 在窗体中预览 gif 文件
        /// </summary>
        /// <param name="owner">所属窗口</param>
        /// <param name="gifFilePath">gif文件</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal void Show(System.Windows.Forms.IWin32Window owner, string gifFilePath)
        {
            wbGif.Navigate(gifFilePath);
            this.Text = "预览：" + System.IO.Path.GetFileNameWithoutExtension(gifFilePath) + "（右键刷新、另存文件）";
            // Same as the single-argument overload, except the window is opened with owner as its
            // owner.
            Show(owner);
        }
    }
}
