/*
 * Lets a handler supply a password, or set Cancel to skip the check. Password starts empty; its
 * setter stores null or empty input as empty and trims anything else, so " abc " is kept as "abc".
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;

    /// <summary>读取文件时验证密码的事件参数类</summary>
    public class VerifyingPasswordEventArgs : EventArgs {
        /// <summary>实例化一个验证密码的事件参数类的实例</summary>
        public VerifyingPasswordEventArgs()
            : base() {
            this._password = "";
        }

        /// <summary>如果不需要验证则置ture</summary>
        public bool Cancel { get; set; }

        private string _password;
        /// <summary>传入用户验证密码</summary>
        public string Password {
            get {
                return _password;
            }
            set {
                if (String.IsNullOrEmpty(value)) _password = "";
                else _password = value.Trim();
            }
        }
    }
}
