/*
 * Carries the text to show with a progress indicator; the text is set once in the constructor, may
 * be null, and can only be read afterward.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;

    /// <summary>显示进度条的事件参数类</summary>
    public class ProgressTipEventArgs : EventArgs {
        /// <summary>初始化显示进度条的事件参数类的实例</summary>
        /// <param name="tipMsg">进度条显示的文本</param>
        public ProgressTipEventArgs(string tipMsg) {
            this._tipMsg = tipMsg;
        }

        private readonly string _tipMsg;
        /// <summary>进度条显示的文本</summary>
        public string TipMsg {
            get {
                return _tipMsg;
            }
        }
    }
}
