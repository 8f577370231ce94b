/*
 * Sets up the editor: it fills the font-name list from installed families, builds the size-name
 * table that tsrCboFontSize_TextChanged reads, and picks the starting font and size.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace RaldaZa.NetExtension.ControlEx
{
    public partial class RtfEditor : UserControl
    {
        string _rtfFilePath;
        /// <summary>
        /// Stays null until ScreenShotAppPath is set, and ShowScreenShotButton keeps the button
        /// hidden while it is null or empty.
        /// </summary>
        string _screenShotAppPath;

        /// <summary>
        /// Maps size names to points, such as "小四" to 12 and "五号" to 10.5; the size handler uses it
        /// only for text with no digit or dot.
        /// </summary>
        Dictionary<string, float> dicFontSizeMapping;
        public RtfEditor()
        {
            InitializeComponent();

            _rtfFilePath = "";

            dicFontSizeMapping = new Dictionary<string, float>();

            System.Drawing.Text.InstalledFontCollection installedFontCollection = new System.Drawing.Text.InstalledFontCollection();

            foreach (FontFamily fontFamily in installedFontCollection.Families)
            {
                tsrCboFontName.Items.Add(fontFamily.Name);
            }
            this.tsrCboFontName.Text = "宋体";
            // This fires the size handler, but the table is still empty here, so that call finds
            // no entry and returns.
            this.tsrCboFontSize.Text = "小四";

            dicFontSizeMapping.Add("初号", 42);
            dicFontSizeMapping.Add("小初", 36);
            dicFontSizeMapping.Add("一号", 26);
            dicFontSizeMapping.Add("小一", 24);
            dicFontSizeMapping.Add("二号", 22);
            dicFontSizeMapping.Add("小二", 18);
            dicFontSizeMapping.Add("三号", 16);
            dicFontSizeMapping.Add("小三", 15);
            dicFontSizeMapping.Add("四号", 14);
            dicFontSizeMapping.Add("小四", 12);
            dicFontSizeMapping.Add("五号", 10.5f);
            dicFontSizeMapping.Add("小五", 9);
            dicFontSizeMapping.Add("六号", 7.5f);
            dicFontSizeMapping.Add("小六", 6.5f);
            dicFontSizeMapping.Add("七号", 5.5f);
            dicFontSizeMapping.Add("八号", 5f);

            rtxProjectDescription.AutoWordSelection = true;
            rtxProjectDescription.AutoWordSelection = false;
        }
    }
}
