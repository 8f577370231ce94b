using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 消息对话框返回值。
    /// </summary>
    [Serializable]
    public enum TipDialogResult : byte
    {
        //
        // 摘要:
        //     对话框返回值为空
        None,
        //
        // 摘要:
        //     对话框返回值是确定（OK）的按钮
        OK,
        //
        // 摘要:
        //     对话框返回值是取消（取消）的按钮
        Cancel,
        //
        // 摘要:
        //     对话框返回值中止（退出）的按钮
        Abort,
        //
        // 摘要:
        //     对话框返回值重试（再试一次）的按钮
        Retry,
        //
        // 摘要:
        //     对话框返回值忽略（忽略）的按钮
        Ignore,
        //
        // 摘要:
        //     对话框返回值是对话框上标有"是"的按钮
        Yes,
        //
        // 摘要:
        //     对话框的返回值是对话框上标有"否"的按钮
        No,
        //
        // 摘要:
        //     对话框返回值是对话框上的按钮一样(继续执行)
        Continue,
        //
        // 摘要:
        //     对话框返回值是帮助（帮助）按钮在一个消息框
        Help
    }
}
