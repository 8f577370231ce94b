using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 消息对话框图标类型。
    /// </summary>
    [Serializable]
    public enum TipMessageIcon : byte
    {
        //
        // 摘要:
        //     Nothing
        None,
        //
        // 摘要:
        //     Message contains help information.
        Help,
        //
        // 摘要:
        //     Message is a question.
        Question,
        //
        // 摘要:
        //     Message is about a possible problem.
        Exclamation,
        //
        // 摘要:
        //     Message is alerting you to a serious problem.
        Stop,
        //
        // 摘要:
        //     Message reports an error.
        Error,
        //
        // 摘要:
        //     Message is about a possible problem.
        Warning,
        //
        // 摘要:
        //     Message contains information.
        Information,
        //
        // 摘要:
        //     Message warns you about a possible problem.
        LightBulb
    }
}
