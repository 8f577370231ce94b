/*
 * Passes an error's message and stack trace to event handlers as two plain strings; both are fixed
 * in the constructor and can only be read afterward, so handlers get no exception object.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;

    /// <summary>系统异常情况的事件参数类</summary>
    public class ExceptionEventArgs : EventArgs {
        /// <summary>初始化含有未知异常的事件参数实例</summary>
        /// <param name="message">异常消息</param>
        /// <param name="stackTrace">堆栈追踪</param>
        public ExceptionEventArgs(string message, string stackTrace) {
            // Neither argument is checked, so either property can return null.
            _message = message;
            _stackTrace = stackTrace;
        }

        private readonly string _message;
        /// <summary>引发当前异常的消息</summary>
        public string Message {
            get {
                return _message;
            }
        }

        private readonly string _stackTrace;
        /// <summary>获取引发异常的堆栈追踪string</summary>
        public string StackTrace {
            get {
                return _stackTrace;
            }
        }
    }
}
