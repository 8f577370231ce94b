namespace RaldaZa.NetExtension
{
    /// <summary>
    /// 字符串比较运算符的显示文本（MathEx 用于 LogicOperatorType.BeginWith/EndWith 与文本的互查）。
    /// </summary>
    public static class StringEx
    {
        /// <summary>"以…开头"运算符的显示文本</summary>
        public const string BeginWith = "开头为";

        /// <summary>"以…结尾"运算符的显示文本</summary>
        public const string EndWith = "结尾为";
    }
}
