// Stands in for the DevExpress Windows Forms controls (DevExpress.Utils, DevExpress.Data): plain holders and enums.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum ContextItemPosition { Default, Near, Center, Far }
    public enum ContextItemPanel { Default, Top, Bottom, Left, Right }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
        public Trimming Trimming { get; set; }
    }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class AppearanceObject
    {
        public event EventHandler Changed;
        Color back, fore; Font font;
        public Color BackColor { get => back; set { back = value; Options.UseBackColor = true; Changed?.Invoke(this, EventArgs.Empty); } }
        public Color ForeColor { get => fore; set { fore = value; Options.UseForeColor = true; Changed?.Invoke(this, EventArgs.Empty); } }
        public Font Font { get => font; set { font = value; Options.UseFont = true; Changed?.Invoke(this, EventArgs.Empty); } }
        public Image Image { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        public void Reset() { back = fore = Color.Empty; font = null; }
        public void Assign(AppearanceObject o) { back = o.back; fore = o.fore; font = o.font; }
        internal void ApplyTo(Control c)
        {
            if (Options.UseBackColor && !back.IsEmpty) c.BackColor = back;
            if (Options.UseForeColor && !fore.IsEmpty) c.ForeColor = fore;
            if (Options.UseFont && font != null) c.Font = font;
        }
        public AppearanceObject Normal => this;
    }

    public class StateAppearances : AppearanceObject
    {
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Pressed { get; } = new AppearanceObject();
        public AppearanceObject Disabled { get; } = new AppearanceObject();
        public AppearanceObject Focused { get; } = new AppearanceObject();
    }

    public abstract class BaseToolTipItem { }
    public class ToolTipItem : BaseToolTipItem
    {
        public string Text { get; set; }
        public Image Image { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public ToolTipItemImageOptions ImageOptions { get; } = new ToolTipItemImageOptions();
        public int LeftIndent { get; set; }
    }
    public class ToolTipItemImageOptions { public Image Image { get; set; } }
    public class ToolTipTitleItem : ToolTipItem { }
    public class ToolTipItemCollection : List<BaseToolTipItem>
    {
        public ToolTipItem Add(string text) { var t = new ToolTipItem { Text = text }; base.Add(t); return t; }
    }
    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();
        public int MaxWidth { get; set; }
        public bool AllowHtmlText { get; set; }
        public override string ToString()
        {
            var parts = new List<string>();
            foreach (var i in Items) if (i is ToolTipItem t && !string.IsNullOrEmpty(t.Text)) parts.Add(t.Text);
            return string.Join(Environment.NewLine, parts);
        }
    }

    public class ContextButtonBase
    {
        public string Name { get; set; }
        public string Caption { get; set; }
        public string Hint { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public ContextItemAlignmentOptions AlignmentOptions { get; } = new ContextItemAlignmentOptions();
        public Guid Id { get; set; } = Guid.NewGuid();
        public Size Size { get; set; }
        public Color BackColor { get; set; }
        public ContextButtonImageOptions ImageOptions { get; } = new ContextButtonImageOptions();
        public Image Glyph { get; set; }
    }
    public class ContextButtonImageOptions { public Image Image { get; set; } public Image Glyph { get; set; } }
    public class ContextItemAlignmentOptions { public ContextItemPosition Position { get; set; } public ContextItemPanel Panel { get; set; } }
    public class SimpleContextButton : ContextButtonBase { }
    public class ContextItemCollection : List<ContextButtonBase> { }
    public class ContextButtonOptions { }
}

namespace DevExpress.Utils.Menu
{
    public class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) { Caption = caption; if (click != null) Click += click; }
        public string Caption { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool BeginGroup { get; set; }
        public object Tag { get; set; }
        public System.Drawing.Image Image { get; set; }
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }
    public class DXMenuItemCollection : List<DXMenuItem> { }
    public class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { }
        public DXSubMenuItem(string caption) : base(caption) { }
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
        internal ContextMenuStrip ToStrip()
        {
            var cm = new ContextMenuStrip();
            foreach (var i in Items)
            {
                if (!i.Visible) continue;
                if (i.BeginGroup && cm.Items.Count > 0) cm.Items.Add(new ToolStripSeparator());
                var mi = new ToolStripMenuItem(i.Caption) { Enabled = i.Enabled };
                var item = i; mi.Click += (s, e) => item.PerformClick();
                cm.Items.Add(mi);
            }
            return cm;
        }
    }
    public class DXPopupMenu : DXSubMenuItem { }
}

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
}
