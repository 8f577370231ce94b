namespace RaldaZa.NetExtension.ControlEx
{
    /// <summary>
    /// Values start at 0, so an unset direction is cxsdLeftToRight.
    /// </summary>
    public enum CxSplitterDirection
    {
        /// <summary>
        /// 从左向右
        /// </summary>
        cxsdLeftToRight,
        /// <summary>
        /// 从右向左
        /// </summary>
        cxsdRightToLeft,
        /// <summary>
        /// 从上往下
        /// </summary>
        cxsdTopToBottom,
        /// <summary>
        /// 从下往上
        /// </summary>
        cxsdBottomToTop
    }

    public enum CxSplitterHotZoneStyle
    {
        /// <summary>
        /// None is zero, so an unset style is None.
        /// </summary>
        None,
        /// <summary>
        /// 箭头显示
        /// </summary>
        XPTaskBar,
        /// <summary>
        /// 显示一个小圆点
        /// </summary>
        Simple,
        /// <summary>
        /// Media player 8的样式显示
        /// </summary>
        MediaPlayer8
    }

    /// <summary>
    /// CxSplitter内部控件的状态。
    /// </summary>
    public enum CxSplitterState
    {
        /// <summary>
        /// ssOpened is zero, so an unset state reads as opened.
        /// </summary>
        ssOpened,
        ssClosed
    }
}
