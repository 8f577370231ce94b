using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 消息对话框显示按钮类型。
    /// </summary>
    [Serializable]
    public enum TipMessageButtons : byte
    {
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.OK
        OK,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.OK和System.Windows.Forms.DialogResult.Cancel
        OKCancel,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Abort， System.Windows.Forms.DialogResult.Retry和System.Windows.Forms.DialogResult.Ignore
        AbortRetryIgnore,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Yes， System.Windows.Forms.DialogResult.No，和System.Windows.Forms.DialogResult.Cancel
        YesNoCancel,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Yes和System.Windows.Forms.DialogResult.No
        YesNo,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Retry和System.Windows.Forms.DialogResult.Cancel
        RetryCancel,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Continue和System.Windows.Forms.DialogResult.Cancel
        ContinueCancel,
        //
        // 摘要:
        //     System.Windows.Forms.DialogResult.Abort和System.Windows.Forms.DialogResult.Continue
        ContinueAbort
    }
}
