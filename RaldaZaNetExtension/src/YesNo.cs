using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 是或否。
    /// </summary>
    [Serializable]
    public enum YesNo : byte
    {
        //
        // 摘要:
        //     通用
        通用,
        //
        // 摘要:
        //     是
        是,
        //
        // 摘要:
        //     否
        否
    }
}
