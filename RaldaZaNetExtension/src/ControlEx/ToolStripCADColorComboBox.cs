/*
 * Hosts the same owner-drawn list of named colors in a tool strip, reaching the hosted ComboBox
 * for the display member and drawing. Items are KeyValuePairs of name and Color; AddDefaultColor
 * puts "ByLayer" first and "Custom" last and selects the first entry, which SetColorByLayer relies
 * on. Selecting an entry, setting Color, or calling SetCurrentColor or SetColorByLayer updates
 * _color and raises ColorChanged only when the value differs, while isHandleSelectIndexChanged
 * mutes OnSelectedIndexChanged during changes made by code. Picking "Custom" opens a ColorDialog
 * and, on OK, selects the chosen color, adding it as a new entry if it is absent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
namespace RaldaZa.NetExtension.ControlEx
{
    public class ToolStripCADColorComboBox : ToolStripComboBox
    {
        private ColorDialog cdlColorDefine=null;
        /// <summary>
        /// While false, OnSelectedIndexChanged returns at once, so selections made by code do not
        /// raise a second event or open the dialog.
        /// </summary>
        private bool isHandleSelectIndexChanged = true;
        public event EventHandler<EventArgs> ColorChanged;

        private Color _color;
        public Color Color
        {
            get { return _color; }
            set
            {
                // With isAdd false, an unknown color clears the selection instead of adding an
                // entry, while the assignment below still stores it.
                SetCurrentColor(value, false);
                _color = value;
            }
        }

        public bool IsByLayer
        {
            get
            {
                // Requires a selection; with none, the unboxing cast of a null SelectedItem
                // throws.
                return ((KeyValuePair<string, Color>)this.SelectedItem).Key == "ByLayer";
            }
        }
        public ToolStripCADColorComboBox()
        {
            cdlColorDefine = new ColorDialog();
            // DisplayMember, DrawMode and DrawItem belong to the hosted ComboBox, so they are set
            // through it.
            ComboBox.DisplayMember = "Key";
            DropDownStyle = ComboBoxStyle.DropDownList;
            ComboBox.DrawMode = DrawMode.OwnerDrawFixed;
            ComboBox.DrawItem += new DrawItemEventHandler(ComboBox_DrawItem);
        }


        public void AddDefaultColor()
        {
            Items.Add(new KeyValuePair<string, Color>("ByLayer", new Color()));
            Items.Add(new KeyValuePair<string,Color>("Red", Color.FromArgb(255,0,0)));
            Items.Add(new KeyValuePair<string, Color>("Yellow", Color.FromArgb(255, 255, 0)));
            Items.Add(new KeyValuePair<string, Color>("Green", Color.FromArgb(0, 128,0)));
            Items.Add(new KeyValuePair<string,Color>("Cyan",Color.FromArgb(0,255,255)));
            Items.Add(new KeyValuePair<string,Color>("Blue",Color.FromArgb(0,0,255)));
            Items.Add(new KeyValuePair<string, Color>("Magenta", Color.FromArgb(255, 0, 255)));
            Items.Add(new KeyValuePair<string, Color>("White", Color.FromArgb(255, 255, 255)));
            Items.Add(new KeyValuePair<string, Color>("Custom", Color.Transparent));
            // Selecting index 0 runs OnSelectedIndexChanged for ByLayer; its new Color() equals
            // the default _color, so no ColorChanged is raised the first time.
            SelectedIndex = 0;
        }
        public void SetColorByLayer()
        {
            this.isHandleSelectIndexChanged = false;
            // Takes index 0 to be ByLayer, as AddDefaultColor places it; the change is measured
            // before selecting, so the event fires only when the color really changes.
            bool colorIsChanged = ((KeyValuePair<string, Color>)Items[0]).Value != this.Color;
            this.SelectedIndex = 0;
            _color = ((KeyValuePair<string, Color>)this.SelectedItem).Value;
            if (colorIsChanged && ColorChanged != null)
            {
                this.ColorChanged(this, new EventArgs());
            }
            this.isHandleSelectIndexChanged = true;
        }
        public void SetCurrentColor(Color color,bool isAdd)
        {
            foreach (KeyValuePair<string, Color> pair in Items)
            {
                if (pair.Value != color)
                {
                    continue;
                }
                else
                {
                    this.isHandleSelectIndexChanged = false;
                    bool colorIsChanged = this.Color != pair.Value;
                    _color = pair.Value;
                    this.SelectedItem = pair;
                    if (colorIsChanged && ColorChanged != null)
                    {
                        this.ColorChanged(this, new EventArgs());
                    }
                    this.isHandleSelectIndexChanged = true;
                    return;
                }
            }
            if (isAdd)
            {
                // Example: RGB 0,128,255, not yet listed, is added as "Custom -16744193" just
                // before the last entry.
                KeyValuePair<string, Color> newItem = new KeyValuePair<string, Color>("Custom " + color.ToArgb().ToString(), color);
                Items.Insert(Items.Count - 1, newItem);
                this.SelectedItem = newItem;
                // This test runs after SelectedItem is set; if that selection already updated
                // _color through OnSelectedIndexChanged, the event is not raised a second time.
                bool colorIsChanged = this.Color != newItem.Value;
                _color = newItem.Value;
                if (colorIsChanged && ColorChanged != null)
                {
                    this.ColorChanged(this, new EventArgs());
                }
            }
            else
            {
                // An unmatched color clears the selection and leaves _color untouched.
                this.SelectedIndex = -1;
            }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            if (!this.isHandleSelectIndexChanged || this.SelectedIndex < 0)
            {
                return;
            }
            // Text is the entry's Key; only the exact name "Custom" opens the dialog, not added
            // entries such as "Custom -16744193".
            if (this.Text == "Custom")
            {
                this.isHandleSelectIndexChanged = false;
                // Going back to the previous color first means a cancelled dialog leaves the
                // earlier selection in place.
                SetCurrentColor(this._color, false);
                if (this.cdlColorDefine.ShowDialog() == DialogResult.OK)
                {
                    // isAdd true selects the chosen color, inserting a new entry before the last
                    // one if none matches.
                    SetCurrentColor(this.cdlColorDefine.Color, true);
                }
                this.isHandleSelectIndexChanged = true;
            }
            else
            {
                KeyValuePair<string, Color> currenItem = (KeyValuePair<string, Color>)this.SelectedItem;
                bool colorIschanged = _color != currenItem.Value;
                _color = currenItem.Value;
                if (colorIschanged && ColorChanged != null)
                {
                    this.ColorChanged(this, new EventArgs());
                }
            }
            // Reached only for handled selections; suppressed ones skip the base call and its
            // SelectedIndexChanged event.
            base.OnSelectedIndexChanged(e);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            cdlColorDefine.Dispose();
        }

        private void ComboBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index < 0)
            {
                return;
            }
            KeyValuePair<string, Color> item = (KeyValuePair<string, Color>)Items[e.Index];
            SolidBrush brush = new SolidBrush(item.Value);
            Rectangle rect = e.Bounds;
            // The swatch is the left 20 pixels of the bounds shrunk by 2, and the name is drawn at
            // X + 22; the zero-alpha ByLayer color leaves only the border visible.
            rect.Inflate(-2, -2);
            Rectangle myRect = new Rectangle(rect.Location, new Size(20, rect.Height));
            e.Graphics.FillRectangle(brush, myRect);
            e.Graphics.DrawRectangle(Pens.Black, myRect);
            e.Graphics.DrawString(item.Key, e.Font, Brushes.Black, rect.X + 22, rect.Y - 2);
            if (item.Key == "White")
            {
                // The White swatch gets its lower-left half, below the diagonal, filled black.
                e.Graphics.FillPolygon(Brushes.Black, new Point[3] { myRect.Location,
                       new Point(myRect.Location.X, myRect.Location.Y+myRect.Height),
                       new Point(myRect.Location.X+myRect.Width,myRect.Location.Y+myRect.Height)});
            }
            else if (item.Key == "Custom")
            {
                // A horizontal white-to-black gradient covers the transparent Custom swatch.
                System.Drawing.Drawing2D.LinearGradientBrush linearBrush = new System.Drawing.Drawing2D.LinearGradientBrush(myRect, Color.White, Color.Black, 0f);
                e.Graphics.FillRectangle(linearBrush, myRect);
            }
        }
    }
}
