using System;

namespace RaldaZa.NetExtension
{ 
    /// <summary>
    /// 逻辑操作类型
    /// </summary>
   [Serializable]
    public enum LogicOperatorType : byte
    {
       /// <summary>
        /// 无。
       /// </summary>
       None,
        //大于
        Greater,
        //
        // 摘要:
        //     大于或者等于
        GreaterOrEqual,
        //
        // 摘要:
        //     等于
        Equal,
        //
        // 摘要:
        //     不等于
        NoEqual,
        //
        // 摘要:
        //     小于
        Less,
        //
        // 摘要:
        //     小于或等于
        LessOrEqual,
        //
        // 摘要:
        //     包含
        Contain,
        //
        // 摘要:
        //     不包含
        NoContain,
        //
        // 摘要:
        //     以…开头
        BeginWith,
        //
        // 摘要:
        //     以…结尾
        EndWith,
        //
        // 摘要:
        //     MathEx 所用的别名
        GreaterEqual = GreaterOrEqual,
        LessEqual = LessOrEqual,
        NotEqual = NoEqual
    }
}
