using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace RaldaZa.NetExtension.ControlEx
{
    partial class RtfEditor
    {
        /// <summary>
        /// 获取由ContextMenuStrip右键菜单中定义的菜单项
        /// </summary>
        [Browsable(false)]
        public ToolStripItemCollection ContextMenuItem
        {
            get
            {
                return this.cmsProjectDescription.Items;
            }
        }
        /// <summary>
        /// 获取或设置截图程序的路径
        /// </summary>
        public string ScreenShotAppPath
        {
            get
            {
                return _screenShotAppPath;
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    _screenShotAppPath = "";
                    this.ShowScreenShotButton = false;
                }
                else
                {
                    value = value.Trim();
                    if (File.Exists(value))
                    {
                        _screenShotAppPath = value;
                    }
                }
            }
        }
        /// <summary>
        /// 获取或设置截图按钮是否可见
        /// </summary>
        public bool ShowScreenShotButton
        {
            get
            {
                return this.tsrBtnScreenShot.Visible;
            }
            set
            {
                if (value && !string.IsNullOrEmpty(_screenShotAppPath))
                {
                    this.tsrBtnScreenShot.Visible = value;
                }
                else
                {
                    this.tsrBtnScreenShot.Visible = false;
                }
            }
        }
        /// <summary>
        /// 获取或设置选中的文本
        /// </summary>
        [Browsable(false)]
        public string SelectedText
        {
            get
            {
                return this.rtxProjectDescription.SelectedText; 
            }
            set
            {
                this.rtxProjectDescription.SelectedText = value ;    
            }
        }
        /// <summary>
        /// 获取当前打开的Rtf文件路径
        /// </summary>
        public string RtfFilePath
        {
            get
            {
                return _rtfFilePath;
            }
        }
        /// <summary>
        /// 新开一个Rtf文件
        /// </summary>
        public void Clear()
        {
            rtxProjectDescription.Clear();
            rtxProjectDescription.ClearUndo(); //清除撤销缓冲区的信息
        }
        /// <summary>
        /// 打开指定的Rtf文件
        /// </summary>
        /// <param name="rtfFilePath">rtf文件路径</param>
        /// <returns>true：成功；false：失败</returns>
        public bool OpenRtfFile(string rtfFilePath)
        {
            if (!File.Exists(rtfFilePath))
            {
                return false;
            }
            try
            {
                rtxProjectDescription.ClearUndo(); //清除撤销缓冲区的信息
                rtxProjectDescription.LoadFile(rtfFilePath);
                _rtfFilePath = rtfFilePath;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// 自Rtf格式文件中读取数据到编辑器
        /// </summary>
        /// <param name="rtfStream">Rtf流</param>
        /// <returns>真：成功；假：失败</returns>
        public bool OpenRtfFile(Stream rtfStream)
        {
            try
            {
                rtxProjectDescription.ClearUndo(); //清除撤销缓冲区的信息
                rtxProjectDescription.LoadFile(rtfStream, RichTextBoxStreamType.RichText);
                _rtfFilePath = "";
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        public void Paste()
        {
            rtxProjectDescription.Paste();
        }
        /// <summary>
        /// 将当前编辑器中的数据保存到指定Rtf文件
        /// </summary>
        public bool SaveRtfFile(string savePath)
        {
            try
            {
                rtxProjectDescription.SaveFile(savePath);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// 将当前编辑器中的数据以Rtf格式保存
        /// </summary>
        /// <returns>当前编辑器中的数据Rtf格式</returns>
        public Stream Save()
        {
            MemoryStream result = new MemoryStream();

            rtxProjectDescription.SaveFile(result, RichTextBoxStreamType.RichText);
            result.Position = 0;

            return result;
        }
        /// <summary>
        /// 获取或设置选中文本长度
        /// </summary>
        public int SelectionLenght
        {
            get
            {
                return rtxProjectDescription.SelectionLength;
            }
            set
            {
                rtxProjectDescription.SelectionLength = value;
            }
        }
        /// <summary>
        /// 获取或设置选中文本的起始位置
        /// </summary>
        public int SelectionStart
        {
            get
            {
                return rtxProjectDescription.SelectionStart;
            }
            set
            {
                rtxProjectDescription.SelectionStart = value;
            }
        }
        /// <summary>
        /// 设置选中文本是否加粗
        /// </summary>
        /// <param name="bold">是否加粗</param>
        /// <returns>是否成功</returns>
        public bool SetSelectedTextBold(bool bold)
        {
            Font selectionFont = rtxProjectDescription.SelectionFont;

            if (selectionFont == null)
            {
                return false;
            }

            if (bold)
            {
                this.tsrBtnBold.CheckState = CheckState.Unchecked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style ^ FontStyle.Bold);
            }
            else
            {
                this.tsrBtnBold.CheckState = CheckState.Checked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style | FontStyle.Bold);
            }

            return true;
        }
        /// <summary>
        /// 设置选中文本是否斜体
        /// </summary>
        /// <param name="italic">斜体否</param>
        /// <returns>操作结果，真为成功，否则为失败</returns>
        public bool SetSelectedTextItalic(bool italic)
        {
            Font selectionFont = rtxProjectDescription.SelectionFont;

            if (selectionFont == null)
            {
                return false;
            }

            if (italic)
            {
                tsrBtnItalic.CheckState = CheckState.Unchecked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style ^ FontStyle.Italic);
            }
            else
            {
                tsrBtnItalic.CheckState = CheckState.Checked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style | FontStyle.Italic);
            }
            return true;
        }
        /// <summary>
        /// 设置选中文本是否带下划线
        /// </summary>
        /// <param name="withUnderLine">是否带下划线</param>
        /// <returns>真：成功，否则失败</returns>
        public bool SetSelectedTextUnderLine(bool withUnderLine)
        {
            Font selectionFont = rtxProjectDescription.SelectionFont;

            if (selectionFont == null)
            {
                return false;
            }

            if (withUnderLine)
            {
                this.tsrBtnUnderLine.CheckState = CheckState.Unchecked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style ^ FontStyle.Underline);
            }
            else
            {
                this.tsrBtnUnderLine.CheckState = CheckState.Checked;
                rtxProjectDescription.SelectionFont = new Font(selectionFont, selectionFont.Style | FontStyle.Underline);
            }
            return true;
        }
        #region 右键菜单事件处理
        /// <summary>
        /// 右键点击
        /// </summary>
        private void cmsProjectDescription_Opening(object sender, CancelEventArgs e)
        {
            Font selectionFont = rtxProjectDescription.SelectionFont;

            if (rtxProjectDescription.SelectionType == RichTextBoxSelectionTypes.Empty)
            {
                this.tsrMnuCopy.Enabled = false;
                this.tsrMnuClip.Enabled = false;
            }
            else
            {
                this.tsrMnuCopy.Enabled = true;
                this.tsrMnuClip.Enabled = true;
            }
            //设置菜单状态
            if (selectionFont != null)
            {
                if (selectionFont.Bold)
                {
                    this.tsrMnuBold.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrMnuBold.CheckState = CheckState.Unchecked;
                }
                if (selectionFont.Italic)
                {
                    tsrMnuItalic.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrMnuItalic.CheckState = CheckState.Unchecked;
                }
                if (selectionFont.Underline)
                {
                    tsrMnuUnderLine.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrMnuUnderLine.CheckState = CheckState.Unchecked;
                }
            }
            tsrMnuLeftAlign.CheckState = CheckState.Unchecked;
            tsrMnuCenterAlign.CheckState = CheckState.Unchecked;
            tsrMnuRightAlign.CheckState = CheckState.Unchecked;
            if (rtxProjectDescription.SelectionAlignment == HorizontalAlignment.Left)
            {
                tsrMnuLeftAlign.CheckState = CheckState.Checked;
            }
            else if (rtxProjectDescription.SelectionAlignment == HorizontalAlignment.Center)
            {
                tsrMnuCenterAlign.CheckState = CheckState.Checked;
            }
            else
            {
                tsrMnuRightAlign.CheckState = CheckState.Checked;
            }
        }
        #endregion
        #region Rtf编辑事件处理
        /// <summary>
        /// 选中文本变化
        /// </summary>
        private void rtxProjectDescription_SelectionChanged(object sender, EventArgs e)
        {
            if (rtxProjectDescription.SelectionType == RichTextBoxSelectionTypes.Empty)
            {
                tsrBtnCopy.Enabled = false;
                tsrBtnClip.Enabled = false;
            }
            else
            {
                tsrBtnCopy.Enabled = true;
                tsrBtnClip.Enabled = true;
            }
            //当前文本状态检查
            Font selectionFont = rtxProjectDescription.SelectionFont;

            if (selectionFont != null)
            {
                this.tsrCboFontName.Text = selectionFont.Name;
                this.tsrCboFontSize.Text = Math.Round(selectionFont.Size,1).ToString();

                if (selectionFont.Bold)
                {
                    tsrBtnBold.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrBtnBold.CheckState = CheckState.Unchecked;
                }
                if (selectionFont.Italic)
                {
                    tsrBtnItalic.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrBtnItalic.CheckState = CheckState.Unchecked;
                }
                if (selectionFont.Underline)
                {
                    tsrBtnUnderLine.CheckState = CheckState.Checked;
                }
                else
                {
                    tsrBtnUnderLine.CheckState = CheckState.Unchecked;
                }
            }
            tsrBtnLeftAlign.CheckState = CheckState.Unchecked;
            tsrBtnCenterAlign.CheckState = CheckState.Unchecked;
            tsrBtnRightAlign.CheckState = CheckState.Unchecked;
            if (rtxProjectDescription.SelectionAlignment == HorizontalAlignment.Left)
            {
                tsrBtnLeftAlign.CheckState = CheckState.Checked;
            }
            else if (rtxProjectDescription.SelectionAlignment == HorizontalAlignment.Center)
            {
                tsrBtnCenterAlign.CheckState = CheckState.Checked;
            }
            else
            {
                tsrBtnRightAlign.CheckState = CheckState.Checked;
            }
        }
        /// <summary>
        /// 文本已更改
        /// </summary>
        private void rtxProjectDescription_TextChanged(object sender, EventArgs e)
        {
            tsrBtnUndo.Enabled = true;
        }
  
        #endregion
        #region 工具栏按钮事件处理
        /// <summary>
        /// 单击打开按钮
        /// </summary>
        private void tsrBtnOpenRtf_Click(object sender, EventArgs e)
        {
            if (ofdRtf.ShowDialog(this) == DialogResult.OK)
            {
                try
                {
                    rtxProjectDescription.LoadFile(ofdRtf.FileName);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "打开失败：" + ex.Message, "消息", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
        }
        /// <summary>
        /// 单击另存为按钮
        /// </summary>
        private void tsrBtnSaveAs_Click(object sender, EventArgs e)
        {
            sfdRtf.FileName = "Untiltled.rtf";
            if (sfdRtf.ShowDialog(this) == DialogResult.OK)
            {
                try
                {
                    rtxProjectDescription.SaveFile(sfdRtf.FileName);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, "保存失败：" + ex.Message, "消息", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                if (MessageBox.Show(this, "文件已保存至： " + sfdRtf.FileName + "。\n是否马上打开该文件？",
                    "消息", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
                {
                    System.Diagnostics.Process.Start(sfdRtf.FileName);
                }
            }
        }
        /// <summary>
        /// 剪切
        /// </summary>
        private void tsrBtnClip_Click(object sender, EventArgs e)
        {
            rtxProjectDescription.Copy();
            rtxProjectDescription.SelectedText = "";
            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 单击复制按钮
        /// </summary>
        private void tsrBtnCopy_Click(object sender, EventArgs e)
        {
            rtxProjectDescription.Copy();
            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 单击粘贴按钮
        /// </summary>
        private void tsrBtnPaste_Click(object sender, EventArgs e)
        {
            rtxProjectDescription.Paste();
            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 单击截图按钮
        /// </summary>
        private void tsrBtnScreenShot_Click(object sender, EventArgs e)
        {
            Clipboard.Clear();

            System.Diagnostics.Process process = System.Diagnostics.Process.Start(_screenShotAppPath);

            process.WaitForExit();


            if (Clipboard.ContainsImage())
            {
                rtxProjectDescription.Paste();
            }
        }
        /// <summary>
        /// 选中字体名称改变
        /// </summary>
        private void tsrCboFontName_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (rtxProjectDescription.SelectionFont != null)
            {
                rtxProjectDescription.SelectionFont = new Font(tsrCboFontName.Text, 
                    rtxProjectDescription.SelectionFont.Size, rtxProjectDescription.SelectionFont.Style);
            }
        }
        /// <summary>
        /// 字体尺寸数值限制
        /// </summary>
        private void tsrCboFontSize_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (!Regex.IsMatch(e.KeyChar.ToString(), @"[0-9.]") && Convert.ToInt32(e.KeyChar) != 8)
            {
                e.Handled = true;
            }
        }
        /// <summary>
        /// 字体尺寸改变
        /// </summary>
        private void tsrCboFontSize_TextChanged(object sender, EventArgs e)
        {
            float fontSize;
            if (Regex.IsMatch(tsrCboFontSize.Text, @"[0-9.]"))
            {
                if (!float.TryParse(tsrCboFontSize.Text, out fontSize))
                {
                    return;
                }
            }
            else if (dicFontSizeMapping.ContainsKey(tsrCboFontSize.Text))
            {
                fontSize = dicFontSizeMapping[tsrCboFontSize.Text];
            }
            else
            {
                return;
            }
            if (fontSize < 4f)
            {
                fontSize = 4f;
            }
            rtxProjectDescription.SelectionFont = new Font(tsrCboFontName.Text, fontSize,
                rtxProjectDescription.SelectionFont != null ? rtxProjectDescription.SelectionFont.Style : FontStyle.Regular);
        }
        /// <summary>
        /// 撤销上一操作
        /// </summary>
        private void tsrBtnUndo_Click(object sender, EventArgs e)
        {
            if (rtxProjectDescription.CanUndo)
            {
                rtxProjectDescription.Undo();
                tsrBtnRedo.Enabled = true;
            }
            else
            {
                tsrBtnUndo.Enabled = false;
            }
        }
        /// <summary>
        /// 重新执行已撤销的操作
        /// </summary>
        private void tsrBtnRedo_Click(object sender, EventArgs e)
        {
            if (rtxProjectDescription.CanRedo)
            {
                rtxProjectDescription.Redo();
                tsrBtnUndo.Enabled = true;
            }
            else
            {
                tsrBtnRedo.Enabled = false;
            }
        }
        /// <summary>
        /// 选中文本是否加粗
        /// </summary>
        private void tsrBtnBold_Click(object sender, EventArgs e)
        {
            if (SetSelectedTextBold(this.tsrBtnBold.CheckState == CheckState.Checked))
            {
                this.tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
            }
        }
        /// <summary>
        /// 选中文本是否斜体
        /// </summary>
        private void tsrBtnItalic_Click(object sender, EventArgs e)
        {
            if (SetSelectedTextItalic(tsrBtnItalic.CheckState == CheckState.Checked))
            {
                tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
            }
        }
        /// <summary>
        /// 选中文本是否带下划线
        /// </summary>
        private void tsrBtnUnderLine_Click(object sender, EventArgs e)
        {
            if (SetSelectedTextUnderLine(tsrBtnUnderLine.CheckState == CheckState.Checked))
            {
                tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
            }

        }
        /// <summary>
        /// 选中文本字符色
        /// </summary>
        private void tsrBtnFontColor_Click(object sender, EventArgs e)
        {
            if (cldRtf.ShowDialog(this) == DialogResult.OK)
            {
                rtxProjectDescription.SelectionColor = cldRtf.Color;
            }
            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 选中文本左对齐
        /// </summary>
        private void tsrBtnLeftAlign_Click(object sender, EventArgs e)
        {
            tsrBtnCenterAlign.CheckState = CheckState.Unchecked;
            tsrBtnRightAlign.CheckState = CheckState.Unchecked;

            if (tsrBtnLeftAlign.CheckState == CheckState.Unchecked)
            {
                tsrBtnLeftAlign.CheckState = CheckState.Checked;

                rtxProjectDescription.SelectionAlignment = HorizontalAlignment.Left;
            }

            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 选中文本居中对齐
        /// </summary>
        private void tsrBtnCenterAlign_Click(object sender, EventArgs e)
        {
            tsrBtnLeftAlign.CheckState = CheckState.Unchecked;
            tsrBtnRightAlign.CheckState = CheckState.Unchecked;

            if (tsrBtnCenterAlign.CheckState == CheckState.Unchecked)
            {
                tsrBtnCenterAlign.CheckState = CheckState.Checked;

                rtxProjectDescription.SelectionAlignment = HorizontalAlignment.Center;
            }

            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        /// <summary>
        /// 选中文本右对齐
        /// </summary>
        private void tsrBtnRightAlign_Click(object sender, EventArgs e)
        {
            tsrBtnLeftAlign.CheckState = CheckState.Unchecked;
            tsrBtnCenterAlign.CheckState = CheckState.Unchecked;

            if (tsrBtnRightAlign.CheckState == CheckState.Unchecked)
            {
                tsrBtnRightAlign.CheckState = CheckState.Checked;

                rtxProjectDescription.SelectionAlignment = HorizontalAlignment.Right;
            }

            tsrBtnUndo.Enabled = rtxProjectDescription.CanUndo;
        }
        #endregion
        #region 组件设计器自动生成代码
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RtfEditor));
            this.cmsProjectDescription = new System.Windows.Forms.ContextMenuStrip();
            this.tsrMnuClip = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.格式ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuBold = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuItalic = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuUnderLine = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrMnuLeftAlign = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuCenterAlign = new System.Windows.Forms.ToolStripMenuItem();
            this.tsrMnuRightAlign = new System.Windows.Forms.ToolStripMenuItem();
            this.rtxProjectDescription = new System.Windows.Forms.RichTextBox();
            this.cldRtf = new System.Windows.Forms.ColorDialog();
            this.sfdRtf = new System.Windows.Forms.SaveFileDialog();
            this.ofdRtf = new System.Windows.Forms.OpenFileDialog();
            this.tsrEditTool = new System.Windows.Forms.ToolStrip();
            this.tsrBtnSaveAs = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnOpenRtf = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.tsrBtnClip = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnCopy = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnPaste = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnScreenShot = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrCboFontName = new System.Windows.Forms.ToolStripComboBox();
            this.tsrCboFontSize = new System.Windows.Forms.ToolStripComboBox();
            this.ToolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrBtnUndo = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnRedo = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrBtnBold = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnItalic = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnUnderLine = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrBtnFontColor = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.tsrBtnLeftAlign = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnCenterAlign = new System.Windows.Forms.ToolStripButton();
            this.tsrBtnRightAlign = new System.Windows.Forms.ToolStripButton();
            this.cmsProjectDescription.SuspendLayout();
            this.tsrEditTool.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmsProjectDescription
            // 
            this.cmsProjectDescription.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsrMnuClip,
            this.tsrMnuCopy,
            this.tsrMnuPaste,
            this.格式ToolStripMenuItem});
            this.cmsProjectDescription.Name = "ContextMenuStrip1";
            this.cmsProjectDescription.Size = new System.Drawing.Size(101, 92);
            this.cmsProjectDescription.Opening += new System.ComponentModel.CancelEventHandler(this.cmsProjectDescription_Opening);
            // 
            // tsrMnuClip
            // 
            this.tsrMnuClip.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuClip.Image")));
            this.tsrMnuClip.Name = "tsrMnuClip";
            this.tsrMnuClip.Size = new System.Drawing.Size(100, 22);
            this.tsrMnuClip.Text = "剪切(&T)";
            this.tsrMnuClip.Click += new System.EventHandler(this.tsrBtnClip_Click);
            // 
            // tsrMnuCopy
            // 
            this.tsrMnuCopy.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuCopy.Image")));
            this.tsrMnuCopy.Name = "tsrMnuCopy";
            this.tsrMnuCopy.Size = new System.Drawing.Size(100, 22);
            this.tsrMnuCopy.Text = "复制(&C)";
            this.tsrMnuCopy.Click += new System.EventHandler(this.tsrBtnCopy_Click);
            // 
            // tsrMnuPaste
            // 
            this.tsrMnuPaste.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuPaste.Image")));
            this.tsrMnuPaste.Name = "tsrMnuPaste";
            this.tsrMnuPaste.Size = new System.Drawing.Size(100, 22);
            this.tsrMnuPaste.Text = "粘贴(&P)";
            this.tsrMnuPaste.Click += new System.EventHandler(this.tsrBtnPaste_Click);
            // 
            // 格式ToolStripMenuItem
            // 
            this.格式ToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsrMnuBold,
            this.tsrMnuItalic,
            this.tsrMnuUnderLine,
            this.ToolStripSeparator5,
            this.tsrMnuLeftAlign,
            this.tsrMnuCenterAlign,
            this.tsrMnuRightAlign});
            this.格式ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("格式ToolStripMenuItem.Image")));
            this.格式ToolStripMenuItem.Name = "格式ToolStripMenuItem";
            this.格式ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.格式ToolStripMenuItem.Text = "格式(&F)";
            // 
            // tsrMnuBold
            // 
            this.tsrMnuBold.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuBold.Image")));
            this.tsrMnuBold.Name = "tsrMnuBold";
            this.tsrMnuBold.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuBold.Text = "加粗(&B)";
            this.tsrMnuBold.Click += new System.EventHandler(this.tsrBtnBold_Click);
            // 
            // tsrMnuItalic
            // 
            this.tsrMnuItalic.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuItalic.Image")));
            this.tsrMnuItalic.Name = "tsrMnuItalic";
            this.tsrMnuItalic.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuItalic.Text = "斜体(&I)";
            this.tsrMnuItalic.Click += new System.EventHandler(this.tsrBtnItalic_Click);
            // 
            // tsrMnuUnderLine
            // 
            this.tsrMnuUnderLine.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuUnderLine.Image")));
            this.tsrMnuUnderLine.Name = "tsrMnuUnderLine";
            this.tsrMnuUnderLine.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuUnderLine.Text = "下划线(&U)";
            this.tsrMnuUnderLine.Click += new System.EventHandler(this.tsrBtnUnderLine_Click);
            // 
            // ToolStripSeparator5
            // 
            this.ToolStripSeparator5.Name = "ToolStripSeparator5";
            this.ToolStripSeparator5.Size = new System.Drawing.Size(109, 6);
            // 
            // tsrMnuLeftAlign
            // 
            this.tsrMnuLeftAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuLeftAlign.Image")));
            this.tsrMnuLeftAlign.Name = "tsrMnuLeftAlign";
            this.tsrMnuLeftAlign.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuLeftAlign.Text = "左对齐";
            this.tsrMnuLeftAlign.Click += new System.EventHandler(this.tsrBtnLeftAlign_Click);
            // 
            // tsrMnuCenterAlign
            // 
            this.tsrMnuCenterAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuCenterAlign.Image")));
            this.tsrMnuCenterAlign.Name = "tsrMnuCenterAlign";
            this.tsrMnuCenterAlign.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuCenterAlign.Text = "居中";
            this.tsrMnuCenterAlign.Click += new System.EventHandler(this.tsrBtnCenterAlign_Click);
            // 
            // tsrMnuRightAlign
            // 
            this.tsrMnuRightAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrMnuRightAlign.Image")));
            this.tsrMnuRightAlign.Name = "tsrMnuRightAlign";
            this.tsrMnuRightAlign.Size = new System.Drawing.Size(112, 22);
            this.tsrMnuRightAlign.Text = "右对齐";
            this.tsrMnuRightAlign.Click += new System.EventHandler(this.tsrBtnRightAlign_Click);
            // 
            // rtxProjectDescription
            // 
            this.rtxProjectDescription.ContextMenuStrip = this.cmsProjectDescription;
            this.rtxProjectDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtxProjectDescription.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.rtxProjectDescription.HideSelection = false;
            this.rtxProjectDescription.Location = new System.Drawing.Point(0, 25);
            this.rtxProjectDescription.Name = "rtxProjectDescription";
            this.rtxProjectDescription.Size = new System.Drawing.Size(892, 585);
            this.rtxProjectDescription.TabIndex = 36;
            this.rtxProjectDescription.Text = "";
            this.rtxProjectDescription.SelectionChanged += new System.EventHandler(this.rtxProjectDescription_SelectionChanged);
            this.rtxProjectDescription.TextChanged += new System.EventHandler(this.rtxProjectDescription_TextChanged);
            // 
            // sfdRtf
            // 
            this.sfdRtf.Filter = "Rtf文件|*.rtf|Word文件|*.dox|所有文件|*.*";
            // 
            // ofdRtf
            // 
            this.ofdRtf.Filter = "Rtf文件|*.rtf|Word文件|*.dox|所有文件|*.*";
            // 
            // tsrEditTool
            // 
            this.tsrEditTool.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(236)))), ((int)(((byte)(251)))));
            this.tsrEditTool.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsrBtnSaveAs,
            this.tsrBtnOpenRtf,
            this.toolStripSeparator,
            this.tsrBtnClip,
            this.tsrBtnCopy,
            this.tsrBtnPaste,
            this.tsrBtnScreenShot,
            this.ToolStripSeparator7,
            this.tsrCboFontName,
            this.tsrCboFontSize,
            this.ToolStripSeparator6,
            this.tsrBtnUndo,
            this.tsrBtnRedo,
            this.ToolStripSeparator2,
            this.tsrBtnBold,
            this.tsrBtnItalic,
            this.tsrBtnUnderLine,
            this.ToolStripSeparator3,
            this.tsrBtnFontColor,
            this.ToolStripSeparator4,
            this.tsrBtnLeftAlign,
            this.tsrBtnCenterAlign,
            this.tsrBtnRightAlign});
            this.tsrEditTool.Location = new System.Drawing.Point(0, 0);
            this.tsrEditTool.Name = "tsrEditTool";
            this.tsrEditTool.Size = new System.Drawing.Size(892, 25);
            this.tsrEditTool.TabIndex = 35;
            this.tsrEditTool.Text = "ToolStrip1";
            // 
            // tsrBtnSaveAs
            // 
            this.tsrBtnSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnSaveAs.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnSaveAs.Image")));
            this.tsrBtnSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnSaveAs.Name = "tsrBtnSaveAs";
            this.tsrBtnSaveAs.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnSaveAs.Text = "另存为";
            this.tsrBtnSaveAs.ToolTipText = "另存为";
            this.tsrBtnSaveAs.Click += new System.EventHandler(this.tsrBtnSaveAs_Click);
            // 
            // tsrBtnOpenRtf
            // 
            this.tsrBtnOpenRtf.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnOpenRtf.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnOpenRtf.Image")));
            this.tsrBtnOpenRtf.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnOpenRtf.Name = "tsrBtnOpenRtf";
            this.tsrBtnOpenRtf.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnOpenRtf.Text = "打开";
            this.tsrBtnOpenRtf.ToolTipText = "打开文本文档";
            this.tsrBtnOpenRtf.Click += new System.EventHandler(this.tsrBtnOpenRtf_Click);
            // 
            // toolStripSeparator
            // 
            this.toolStripSeparator.Name = "toolStripSeparator";
            this.toolStripSeparator.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrBtnClip
            // 
            this.tsrBtnClip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnClip.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnClip.Image")));
            this.tsrBtnClip.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnClip.Name = "tsrBtnClip";
            this.tsrBtnClip.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnClip.Text = "剪切";
            this.tsrBtnClip.Click += new System.EventHandler(this.tsrBtnClip_Click);
            // 
            // tsrBtnCopy
            // 
            this.tsrBtnCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnCopy.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnCopy.Image")));
            this.tsrBtnCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnCopy.Name = "tsrBtnCopy";
            this.tsrBtnCopy.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnCopy.Text = "复制";
            this.tsrBtnCopy.Click += new System.EventHandler(this.tsrBtnCopy_Click);
            // 
            // tsrBtnPaste
            // 
            this.tsrBtnPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnPaste.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnPaste.Image")));
            this.tsrBtnPaste.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnPaste.Name = "tsrBtnPaste";
            this.tsrBtnPaste.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnPaste.Text = "粘帖";
            this.tsrBtnPaste.Click += new System.EventHandler(this.tsrBtnPaste_Click);
            // 
            // tsrBtnScreenShot
            // 
            this.tsrBtnScreenShot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnScreenShot.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnScreenShot.Image")));
            this.tsrBtnScreenShot.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnScreenShot.Name = "tsrBtnScreenShot";
            this.tsrBtnScreenShot.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnScreenShot.Text = "截图";
            this.tsrBtnScreenShot.ToolTipText = "矩形截图";
            this.tsrBtnScreenShot.Visible = false;
            this.tsrBtnScreenShot.Click += new System.EventHandler(this.tsrBtnScreenShot_Click);
            // 
            // ToolStripSeparator7
            // 
            this.ToolStripSeparator7.Name = "ToolStripSeparator7";
            this.ToolStripSeparator7.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrCboFontName
            // 
            this.tsrCboFontName.AutoSize = false;
            this.tsrCboFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tsrCboFontName.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.tsrCboFontName.Name = "tsrCboFontName";
            this.tsrCboFontName.Size = new System.Drawing.Size(121, 25);
            this.tsrCboFontName.SelectedIndexChanged += new System.EventHandler(this.tsrCboFontName_SelectedIndexChanged);
            // 
            // tsrCboFontSize
            // 
            this.tsrCboFontSize.AutoSize = false;
            this.tsrCboFontSize.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.tsrCboFontSize.Items.AddRange(new object[] {
            "初号",
            "小初",
            "一号",
            "小一",
            "二号",
            "小二",
            "三号",
            "小三",
            "四号",
            "小四",
            "五号",
            "小五",
            "六号",
            "小六",
            "七号",
            "八号"});
            this.tsrCboFontSize.Name = "tsrCboFontSize";
            this.tsrCboFontSize.Size = new System.Drawing.Size(50, 25);
            this.tsrCboFontSize.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.tsrCboFontSize_KeyPress);
            this.tsrCboFontSize.TextChanged += new System.EventHandler(this.tsrCboFontSize_TextChanged);
            // 
            // ToolStripSeparator6
            // 
            this.ToolStripSeparator6.Name = "ToolStripSeparator6";
            this.ToolStripSeparator6.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrBtnUndo
            // 
            this.tsrBtnUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnUndo.Enabled = false;
            this.tsrBtnUndo.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnUndo.Image")));
            this.tsrBtnUndo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnUndo.Name = "tsrBtnUndo";
            this.tsrBtnUndo.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnUndo.Text = "撤销";
            this.tsrBtnUndo.ToolTipText = "撤销";
            this.tsrBtnUndo.Click += new System.EventHandler(this.tsrBtnUndo_Click);
            // 
            // tsrBtnRedo
            // 
            this.tsrBtnRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnRedo.Enabled = false;
            this.tsrBtnRedo.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnRedo.Image")));
            this.tsrBtnRedo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnRedo.Name = "tsrBtnRedo";
            this.tsrBtnRedo.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnRedo.Text = "恢复";
            this.tsrBtnRedo.ToolTipText = "恢复";
            this.tsrBtnRedo.Click += new System.EventHandler(this.tsrBtnRedo_Click);
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrBtnBold
            // 
            this.tsrBtnBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnBold.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnBold.Image")));
            this.tsrBtnBold.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnBold.Name = "tsrBtnBold";
            this.tsrBtnBold.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnBold.Text = "加粗";
            this.tsrBtnBold.ToolTipText = "加粗(&B)";
            this.tsrBtnBold.Click += new System.EventHandler(this.tsrBtnBold_Click);
            // 
            // tsrBtnItalic
            // 
            this.tsrBtnItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnItalic.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnItalic.Image")));
            this.tsrBtnItalic.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnItalic.Name = "tsrBtnItalic";
            this.tsrBtnItalic.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnItalic.Text = "斜体";
            this.tsrBtnItalic.ToolTipText = "斜体(&I)";
            this.tsrBtnItalic.Click += new System.EventHandler(this.tsrBtnItalic_Click);
            // 
            // tsrBtnUnderLine
            // 
            this.tsrBtnUnderLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnUnderLine.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnUnderLine.Image")));
            this.tsrBtnUnderLine.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnUnderLine.Name = "tsrBtnUnderLine";
            this.tsrBtnUnderLine.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnUnderLine.Text = "下划线";
            this.tsrBtnUnderLine.ToolTipText = "下划线(&U)";
            this.tsrBtnUnderLine.Click += new System.EventHandler(this.tsrBtnUnderLine_Click);
            // 
            // ToolStripSeparator3
            // 
            this.ToolStripSeparator3.Name = "ToolStripSeparator3";
            this.ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrBtnFontColor
            // 
            this.tsrBtnFontColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnFontColor.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnFontColor.Image")));
            this.tsrBtnFontColor.ImageTransparentColor = System.Drawing.Color.Violet;
            this.tsrBtnFontColor.Name = "tsrBtnFontColor";
            this.tsrBtnFontColor.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnFontColor.Text = "加粗";
            this.tsrBtnFontColor.ToolTipText = "文字颜色";
            this.tsrBtnFontColor.Click += new System.EventHandler(this.tsrBtnFontColor_Click);
            // 
            // ToolStripSeparator4
            // 
            this.ToolStripSeparator4.Name = "ToolStripSeparator4";
            this.ToolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            // 
            // tsrBtnLeftAlign
            // 
            this.tsrBtnLeftAlign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnLeftAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnLeftAlign.Image")));
            this.tsrBtnLeftAlign.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnLeftAlign.Name = "tsrBtnLeftAlign";
            this.tsrBtnLeftAlign.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnLeftAlign.Text = "左对齐";
            this.tsrBtnLeftAlign.ToolTipText = "左对齐";
            this.tsrBtnLeftAlign.Click += new System.EventHandler(this.tsrBtnLeftAlign_Click);
            // 
            // tsrBtnCenterAlign
            // 
            this.tsrBtnCenterAlign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnCenterAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnCenterAlign.Image")));
            this.tsrBtnCenterAlign.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnCenterAlign.Name = "tsrBtnCenterAlign";
            this.tsrBtnCenterAlign.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnCenterAlign.Text = "居中对齐";
            this.tsrBtnCenterAlign.ToolTipText = "居中";
            this.tsrBtnCenterAlign.Click += new System.EventHandler(this.tsrBtnCenterAlign_Click);
            // 
            // tsrBtnRightAlign
            // 
            this.tsrBtnRightAlign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsrBtnRightAlign.Image = ((System.Drawing.Image)(resources.GetObject("tsrBtnRightAlign.Image")));
            this.tsrBtnRightAlign.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsrBtnRightAlign.Name = "tsrBtnRightAlign";
            this.tsrBtnRightAlign.Size = new System.Drawing.Size(23, 22);
            this.tsrBtnRightAlign.Text = "右对齐";
            this.tsrBtnRightAlign.ToolTipText = "右对齐";
            this.tsrBtnRightAlign.Click += new System.EventHandler(this.tsrBtnRightAlign_Click);
            // 
            // RtfEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.rtxProjectDescription);
            this.Controls.Add(this.tsrEditTool);
            this.Name = "RtfEditor";
            this.Size = new System.Drawing.Size(892, 610);
            this.cmsProjectDescription.ResumeLayout(false);
            this.tsrEditTool.ResumeLayout(false);
            this.tsrEditTool.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal ContextMenuStrip cmsProjectDescription;
        internal ToolStripMenuItem tsrMnuClip;
        internal ToolStripMenuItem tsrMnuCopy;
        internal ToolStripMenuItem tsrMnuPaste;
        internal ToolStripMenuItem 格式ToolStripMenuItem;
        internal ToolStripMenuItem tsrMnuBold;
        internal ToolStripMenuItem tsrMnuItalic;
        internal ToolStripMenuItem tsrMnuUnderLine;
        internal ToolStripSeparator ToolStripSeparator5;
        internal ToolStripMenuItem tsrMnuLeftAlign;
        internal ToolStripMenuItem tsrMnuCenterAlign;
        internal ToolStripMenuItem tsrMnuRightAlign;
        internal RichTextBox rtxProjectDescription;
        internal ColorDialog cldRtf;
        internal SaveFileDialog sfdRtf;
        internal OpenFileDialog ofdRtf;
        internal ToolStrip tsrEditTool;
        internal ToolStripButton tsrBtnSaveAs;
        internal ToolStripButton tsrBtnOpenRtf;
        internal ToolStripSeparator toolStripSeparator;
        internal ToolStripButton tsrBtnClip;
        internal ToolStripButton tsrBtnCopy;
        internal ToolStripButton tsrBtnPaste;
        internal ToolStripButton tsrBtnScreenShot;
        internal ToolStripSeparator ToolStripSeparator7;
        internal ToolStripComboBox tsrCboFontName;
        internal ToolStripComboBox tsrCboFontSize;
        internal ToolStripSeparator ToolStripSeparator6;
        internal ToolStripButton tsrBtnUndo;
        internal ToolStripButton tsrBtnRedo;
        internal ToolStripSeparator ToolStripSeparator2;
        internal ToolStripButton tsrBtnBold;
        internal ToolStripButton tsrBtnItalic;
        internal ToolStripButton tsrBtnUnderLine;
        internal ToolStripSeparator ToolStripSeparator3;
        internal ToolStripButton tsrBtnFontColor;
        internal ToolStripSeparator ToolStripSeparator4;
        internal ToolStripButton tsrBtnLeftAlign;
        internal ToolStripButton tsrBtnCenterAlign;
        internal ToolStripButton tsrBtnRightAlign;
        #endregion
    }
}
