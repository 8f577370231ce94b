/*
 * Display modes for a tool-strip color picker, combining image, text and underline.
 */
using System.Windows.Forms;
using System.Drawing.Design;
using RaldaZa.NetExtension;

namespace RaldaZa.NetExtension.ControlEx
{
    #region 委托及事件，枚举...
    public enum ToolStripColorPickerDisplayType
    {
        /// <summary>
        /// Members count up from zero, so Text equals 7.
        /// </summary>
        NormalImage = 0,
        NormalImageAndText,
        UnderLineAndImage,
        UnderLineAndText,
        UnderLineTextAndImage,
        UnderLineOnly,
        None,
        Text
    }
    #endregion
}
