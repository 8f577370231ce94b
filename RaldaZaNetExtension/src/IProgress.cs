using System;

namespace RaldaZa.NetExtension
{
    /// <summary>
    /// Start or Reset sets the maximum and caption, PerformStep advances the position, SetCaption
    /// changes only the text, and Stop closes.
    /// </summary>
    public interface IProgress
    {
        //
        // 摘要:
        //     表示步进progressbar控件并且增加当前位置。
        void PerformStep();
        //
        // 摘要:
        //     设置进度条的最大值为指定值，并将进度条的位置重置为 0。
        //
        // 参数:
        //   maximum:
        //     进度条的最大值。
        //
        //   caption:
        //     标题。
        void Reset(int maximum, string caption);
        //
        // 摘要:
        //     启动进度条。
        void Start(int maximun, string caption);
        //
        // 摘要:
        //     更新进度条伴随信息。
        void SetCaption(string caption);
        //
        // 摘要:
        //     关闭进度条。
        void Stop();
    }
}
