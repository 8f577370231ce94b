/*
 * Provides an owner-drawn drop-down of named colors: each item is a KeyValuePair of name and
 * Color, painted as a swatch beside its name. AddDefaultColor fills a preset list ending with a
 * "Custom" entry, and AddColor inserts further colors ahead of whatever entry is last. Picking an
 * entry, setting Color or calling SetCurrentColor updates the private _color and raises
 * ColorChanged only when the value really differs. The isHandleSelectIndexChanged flag lets code
 * change the selection without OnSelectedIndexChanged reacting. Choosing "Custom" opens a
 * ColorDialog and selects the picked color.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
namespace RaldaZa.NetExtension.ControlEx
{
    public class CADColorComboBox : ComboBox
    {
        /// <summary>
        /// Dialog shown when the "Custom" entry is picked; created in the constructor and disposed
        /// in Dispose.
        /// </summary>
        private ColorDialog cdlColorDefine=null;
        /// <summary>
        /// When false, OnSelectedIndexChanged returns at once, so code that sets SelectedItem
        /// itself changes the selection without a second ColorChanged or a dialog.
        /// </summary>
        private bool isHandleSelectIndexChanged = true;
        public event EventHandler<EventArgs> ColorChanged;

        /// <summary>
        /// Current color; it can differ from the selected item, since the Color setter stores its
        /// value even when no entry matches and the selection is cleared.
        /// </summary>
        private Color _color;
        public string ColorName
        {
            // Requires a selection: with none, SelectedItem is null and the unboxing cast throws.
            get
            {
                return ((KeyValuePair<string, Color>)this.SelectedItem).Key;
            }
        }
        public Color Color
        {
            get { return _color; }
            // SetCurrentColor selects the first entry with an equal color and raises ColorChanged
            // if needed; the assignment afterwards keeps the value even when no entry matched.
            set
            {
                SetCurrentColor(value);
                _color = value;
            }
        }
        public CADColorComboBox()
        {
            cdlColorDefine = new ColorDialog();
            // Showing the Key makes Text the entry name, which OnSelectedIndexChanged compares
            // with "Custom".
            this.DisplayMember = "Key";
            DropDownStyle = ComboBoxStyle.DropDownList;
            // Owner drawing routes all item painting through ComboBox_DrawItem.
            DrawMode = DrawMode.OwnerDrawFixed;
            DrawItem += new DrawItemEventHandler(ComboBox_DrawItem);
        }

        public void AddColor(Color color, string colorName = null)
        {
            // Entries are matched by Color equality, so a color already in the list is not added
            // again, whatever name is passed.
            bool isExist = false;
            foreach (KeyValuePair<string,Color> pair in Items)
            {
                if (pair.Value==color )
                {
                    isExist = true;
                    break;
                }
            }
            if (!isExist)
            {
                if (string.IsNullOrEmpty(colorName))
                {
                    // Without a name, the signed ARGB integer is used; for example,
                    // Color.FromArgb(255, 0, 0) becomes "-65536".
                    colorName = color.ToArgb().ToString();
                }
                KeyValuePair<string, Color> item = new KeyValuePair<string, Color>(colorName, color);
                if (Items.Count == 0)
                {
                    Items.Add(item);
                }
                else
                {
                    // Inserting before the last entry keeps the "Custom" item from AddDefaultColor
                    // at the end of the list.
                    Items.Insert(Items.Count - 1, item);
                }
            }
        }

        public bool RemoveColor(string colorName)
        {
            // A default pair has a null Key, which below signals that no entry with this name was
            // found.
            KeyValuePair<string, Color> item = new KeyValuePair<string, Color>();
            foreach (KeyValuePair<string,Color> pair in Items)
            {
                if (pair.Key==colorName)
                {
                    item = pair;
                    break;
                }
            }
            if (item.Key==null)
            {
                return false;
            }
            Items.Remove(item);
            return true;
        }
        public void AddDefaultColor()
        {
            // new Color() is an empty color with zero alpha, so its swatch shows only a border;
            // Custom uses Transparent and is recognised by its name, not its color.
            Items.Add(new KeyValuePair<string, Color>("ByLayer", new Color()));
            Items.Add(new KeyValuePair<string,Color>("Red", Color.FromArgb(255,0,0)));
            Items.Add(new KeyValuePair<string, Color>("Yellow", Color.FromArgb(255, 255, 0)));
            Items.Add(new KeyValuePair<string, Color>("Green", Color.FromArgb(0, 128,0)));
            Items.Add(new KeyValuePair<string,Color>("Cyan",Color.FromArgb(0,255,255)));
            Items.Add(new KeyValuePair<string,Color>("Blue",Color.FromArgb(0,0,255)));
            Items.Add(new KeyValuePair<string, Color>("Magenta", Color.FromArgb(255, 0, 255)));
            Items.Add(new KeyValuePair<string, Color>("White", Color.FromArgb(255, 255, 255)));
            Items.Add(new KeyValuePair<string, Color>("Custom", Color.Transparent));
        }
        public void SetColorByLayer()
        {
            // Selection changes here are silent: no ColorChanged is raised, even if the color
            // differs.
            this.isHandleSelectIndexChanged = false;
            foreach (KeyValuePair<string,Color> item in Items)
            {
                if (item.Key=="ByLayer")
                {
                    this.SelectedItem = item;
                    this._color = item.Value;
                    break;
                }
            }
            
            this.isHandleSelectIndexChanged = true;
        }
        public void SetCurrentColor(Color color)
        {
            // Selects the first entry with an equal color; the flag stops the SelectedItem
            // assignment from running OnSelectedIndexChanged, so the event below is the only one
            // raised.
            foreach (KeyValuePair<string,Color> pair in Items)
            {
                if (pair.Value != color)
                {
                    continue;
                }
                else
                {
                    this.isHandleSelectIndexChanged = false;
                    // Compared before _color is overwritten, so the event fires only on a real
                    // change.
                    bool colorIsChanged = this.Color != pair.Value;
                    _color = pair.Value;
                    this.SelectedItem = pair;
                    if (colorIsChanged&&ColorChanged!=null)
                    {
                        this.ColorChanged(this, new EventArgs());
                    }
                    this.isHandleSelectIndexChanged = true;
                    return;
                }
            }
            // No match clears the selection; _color is left unchanged, and OnSelectedIndexChanged
            // ignores the negative index.
            this.SelectedIndex = -1;
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            // Suppressed or cleared selections also skip base.OnSelectedIndexChanged, so
            // SelectedIndexChanged subscribers are not told of them.
            if (!this.isHandleSelectIndexChanged || this.SelectedIndex < 0)
            {
                return;
            }
            if(this.Text=="Custom")
            {
                this.isHandleSelectIndexChanged = false;
                // Reselects the previous color first, so the list does not stay on "Custom" if the
                // dialog is cancelled.
                SetCurrentColor(this._color);
                if (this.cdlColorDefine.ShowDialog()==DialogResult.OK)
                {
                    // Example: with Red selected, picking Custom and choosing RGB 0,128,255 adds
                    // an entry named by its ARGB integer before Custom, and SetCurrentColor
                    // selects it and raises ColorChanged; a color already listed is just selected.
                    AddColor(this.cdlColorDefine.Color, null);
                    SetCurrentColor(this.cdlColorDefine.Color);
                }
                this.isHandleSelectIndexChanged = true;
            }
            else
            {
                KeyValuePair<string, Color> currenItem = (KeyValuePair<string, Color>)this.SelectedItem;
                bool colorIschanged= _color!=currenItem.Value;
                _color = currenItem.Value;
                if (colorIschanged && ColorChanged != null)
                {
                    this.ColorChanged(this, new EventArgs());
                }
            }
            base.OnSelectedIndexChanged(e);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            cdlColorDefine.Dispose();
        }

        private void ComboBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            // Index -1 is passed when there is no item to draw, and nothing is painted then.
            if (e.Index < 0)
            {
                return;
            }
            KeyValuePair<string, Color> item = (KeyValuePair<string, Color>)Items[e.Index];
            SolidBrush brush = new SolidBrush(item.Value);
            Rectangle rect = e.Bounds;
            // Shrinks the bounds by 2 pixels on each side; the swatch takes the left 20 pixels,
            // and the name starts 2 pixels after it, at X + 22.
            rect.Inflate(-2, -2);
            Rectangle myRect=new Rectangle(rect.Location,new Size(20,rect.Height));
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
                // Angle 0 gives a horizontal white-to-black gradient, painted over the transparent
                // fill of Custom.
                System.Drawing.Drawing2D.LinearGradientBrush linearBrush=new System.Drawing.Drawing2D.LinearGradientBrush(myRect,Color.White,Color.Black,0f);
                e.Graphics.FillRectangle(linearBrush, myRect);
            }
        }
    }
}
