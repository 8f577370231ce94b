/*
 * Widens the drop-down list when it opens so the longest item text fits, while the closed control
 * keeps its own width. A ToolTip is created in the constructor and given the control's text as it
 * is at that moment.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace RaldaZa.NetExtension.ControlEx
{
    public class ComboBoxEx:ComboBox
    {
        private ToolTip tipItem;
        public ComboBoxEx():base()
        {
            tipItem = new ToolTip();
            tipItem.SetToolTip(this,this.Text);
        }
        protected override void OnDropDown(EventArgs e)
        {
            base.OnDropDown(e);
            // With no items, the drop-down width is left as it was.
            if (this.Items.Count == 0)
            {
                return;
            }
            int maxWidth = 0;
            
            foreach (var item in Items)
            {
                maxWidth = Math.Max(maxWidth, TextRenderer.MeasureText(this.GetItemText(item), this.Font).Width);
            }
            // More items than MaxDropDownItems brings a vertical scroll bar, so its width is
            // added. Example: with a widest text of 150, 12 items, MaxDropDownItems 8 and a
            // 17-pixel scroll bar, the width is 167; a control 200 wide raises it to 200.
            if (this.Items.Count > this.MaxDropDownItems)
            {
                maxWidth += SystemInformation.VerticalScrollBarWidth;
            }
            if (maxWidth < this.Width)
            {
                maxWidth = this.Width;
            }
            this.DropDownWidth = maxWidth;

        }

        private void ComboboxEx_MouseEnter(object sender, EventArgs e)
        {
            tipItem.Show(this.Text, this);
        }

        private void tipItem_Popup(object sender, PopupEventArgs e)
        {
            if (TextRenderer.MeasureText(this.Text,this.Font).Width<this.Width )
            {
                e.Cancel = true;
            }
        }
    }
}
