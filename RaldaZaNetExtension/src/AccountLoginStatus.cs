using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// UnHandleError is zero, so an unset status never reads as a valid login.
    /// </summary>
    [Serializable]
    public enum AccountLoginStatus
    {
        //
        // 摘要:
        //     未处理过的错误
        UnHandleError,
        //
        // 摘要:
        //     有效登录
        Effective,
        //
        // 摘要:
        //     过期
        Overdue,
        //
        // 摘要:
        //     通信网络错误
        NetworkError,
        //
        // 摘要:
        //     存在设置为空的属性
        NoneSpeciality,
        //
        // 摘要:
        //     未登录
        Unlogin
    }
}
