/*
 * Carries an authorization check between the code that raises it and its handlers: the raiser
 * fixes at construction whether a login form may be shown, and a handler reports the outcome by
 * setting Authrized, which starts false.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;

    /// <summary>检查授权的事件参数类</summary>
    public class CheckAuthorizeEventArgs : EventArgs {
        /// <summary>初始化检查授权类的实例</summary>
        /// <param name="popupLoginForm">是否弹出登陆窗口,供用户选择账户</param>
        public CheckAuthorizeEventArgs(bool popupLoginForm) {
            this.Authrized = false;
            this._loginAccount = popupLoginForm;
        }

        /// <summary>已得到授权则置true,未得到授权则置false</summary>
        public bool Authrized { get; set; }

        private readonly bool _loginAccount;
        /// <summary>如果未得到授权,是否弹出登录窗口,供用户选择账户</summary>
        public bool LoginAccount {
            get {
                return _loginAccount;
            }
        }
    }
}
