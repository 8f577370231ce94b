using System;
using System.ComponentModel;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 文件操作结果枚举。
    /// </summary>
    [Description("文件操作结果枚举")]
    [Serializable]
    public enum FileOperateResult : byte
    {
        //
        // 摘要:
        //     无
        None,
        //
        // 摘要:
        //     错误
        [Description("错误")]
        Error,
        //
        // 摘要:
        //     无效
        [Description("无效")]
        Invalid,
        //
        // 摘要:
        //     已被占用
        [Description("已被占用")]
        Occupied,
        //
        // 摘要:
        //     用户取消
        [Description("用户取消")]
        UserCancel,
        //
        // 摘要:
        //     文件版本高于支持的版本
        [Description("文件版本高于支持的版本")]
        FileVersionHigher,
        //
        // 摘要:
        //     文件不存在
        [Description("文件不存在")]
        FileNotExist,
        //
        // 摘要:
        //     成功
        [Description("成功")]
        Succeed,
        //
        // 摘要:
        //     验证被拒绝
        [Description("验证被拒绝")]
        VerifyCancel,
        //
        // 摘要:
        //     验证失败
        [Description("验证失败")]
        VerifyFailed,
        //
        // 摘要:
        //     读写错误
        [Description("读写错误")]
        IOFault,
        //
        // 摘要:
        //     条目不存在
        [Description("条目不存在")]
        EntryNotFound,
        //
        // 摘要:
        //     加载或保存文件失败
        [Description("加载或保存文件失败")]
        LoadOrSaveFile
    }
}
