// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraBars): bar items, bars and menus shown as WinForms tool strips.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarItemPaintStyle { Standard, Caption, CaptionGlyph, CaptionInMenu }
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    [Flags] public enum BarCanDockStyle { None = 0, Floating = 1, Left = 2, Top = 4, Right = 8, Bottom = 16, Standalone = 32, All = 63 }
    public enum BarLinkUserDefines { None = 0, Caption = 1, Glyph = 2, PaintStyle = 4, Width = 8 }
    public enum BarItemLinkAlignment { Default, Left, Right }
    public enum BarItemContentAlignment { Default, Near, Center, Far }

    public class BarItemImageOptions : ImageOptions { }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItem : Component
    {
        string caption; bool enabled = true; BarItemVisibility vis;
        public event EventHandler Changed;
        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
        public string Caption { get => caption; set { caption = value; OnChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; OnChanged(); } }
        public BarItemVisibility Visibility { get => vis; set { vis = value; OnChanged(); } }
        public int Id { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public string Hint { get; set; }
        public string Description { get; set; }
        public string AccessibleName { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public Image Glyph { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public Image LargeGlyph { get => ImageOptions.LargeImage; set => ImageOptions.LargeImage = value; }
        public int ImageIndex { get => ImageOptions.ImageIndex; set => ImageOptions.ImageIndex = value; }
        public SuperToolTip SuperTip { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public Ribbon.RibbonItemStyles RibbonStyle { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public StateAppearances ItemAppearance { get; } = new StateAppearances();
        public StateAppearances Appearance => ItemAppearance;
        public BarItemContentAlignment ContentHorizontalAlignment { get; set; }

        public bool AllowRightClickInMenu { get; set; } = true;
        public bool CausesValidation { get; set; }
        public int Width { get; set; }
        public BarManager Manager { get; set; }
        public int MergeOrder { get; set; }
        public List<BarItemLink> Links { get; } = new List<BarItemLink>();
        public event ItemClickEventHandler ItemClick;
        public virtual void PerformClick() => PerformClick(null);
        internal virtual void PerformClick(BarItemLink link)
        {
            if (!Enabled) return;
            var e = new ItemClickEventArgs(this, link ?? Links.FirstOrDefault());
            ItemClick?.Invoke(this, e);
            Manager?.RaiseItemClick(this, e);
            Ribbon?.RaiseItemClick(this, e);
        }
        internal Ribbon.RibbonControl Ribbon;
        internal virtual string Text => Caption;
        internal bool Shown => Visibility == BarItemVisibility.Always || Visibility == BarItemVisibility.OnlyInRuntime;
        public void Refresh() => OnChanged();
    }

    public class BarButtonItem : BarItem
    {
        bool down;
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Manager = manager; Caption = caption; manager?.Items.Add(this); }
        public BarButtonStyle ButtonStyle { get; set; }
        public bool Down { get => down; set { if (down == value) return; down = value; OnChanged();  } }
        public int GroupIndex { get; set; }
        public bool ActAsDropDown { get; set; }
        public PopupMenu DropDownControl { get; set; }
        public SuperToolTip DropDownSuperTip { get; set; }
        internal override void PerformClick(BarItemLink link)
        {
            if (Enabled && ButtonStyle == BarButtonStyle.Check) Down = !Down;
            base.PerformClick(link);
        }
    }
    public class BarStaticItem : BarItem
    {
        public BarStaticItem() { }

        public int LeftIndent { get; set; }
    }
    public class BarEditItem : BarItem
    {
        object value;
        public RepositoryItem Edit { get; set; }
        public int EditWidth { get; set; }
        public object EditValue { get => value; set { if (Equals(this.value, value)) return; this.value = value; OnChanged(); EditValueChanged?.Invoke(this, EventArgs.Empty); } }
        public event EventHandler EditValueChanged;
        public event EventHandler ShowingEditor;
    }
    public class BarSubItem : BarItem, IItemLinksOwner
    {
        public BarSubItem() { ItemLinks = new BarItemLinkCollection(this); }
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => ItemLinks.PersistInfo;
        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        internal void RaisePopup() => Popup?.Invoke(this, EventArgs.Empty);
        internal override void PerformClick(BarItemLink link) { base.PerformClick(link); RaisePopup(); }
    }

    public interface IItemLinksOwner { BarItemLinkCollection ItemLinks { get; } }

    public class BarItemLink
    {
        internal BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public string Caption { get => userCaption ?? Item.Caption; set => userCaption = value; }
        string userCaption;
        public bool Visible { get; set; } = true;
        public BarItemPaintStyle PaintStyle { get; set; }
        public int Width { get; set; }
        public BarLinkUserDefines UserDefine { get; set; }
        public bool Enabled => Item.Enabled;
        public object Data { get; set; }
        public void Focus() { }
        internal bool Shown => Visible && Item.Shown;
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false) { }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup, bool visible, bool mostRecentlyUsed, int width)
        { UserDefine = userDefine; Item = item; Caption = caption; BeginGroup = beginGroup; Visible = visible; Width = width; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public bool Visible { get; } = true;
        public string Caption { get; }
        public int Width { get; }
        public BarLinkUserDefines UserDefine { get; }
    }
    public class LinksInfo : List<LinkPersistInfo>
    {
        readonly BarItemLinkCollection owner;
        internal LinksInfo(BarItemLinkCollection o) { owner = o; }
        public new void Add(LinkPersistInfo i) { base.Add(i); var l = owner.Add(i.Item, i.BeginGroup); l.Visible = i.Visible; if ((i.UserDefine & BarLinkUserDefines.Caption) != 0) l.Caption = i.Caption; if ((i.UserDefine & BarLinkUserDefines.Width) != 0) l.Width = i.Width; }
        public void AddRange(LinkPersistInfo[] items) { foreach (var i in items) Add(i); }
    }

    public class BarItemLinkCollection : IEnumerable<BarItemLink>
    {
        readonly List<BarItemLink> links = new List<BarItemLink>();
        internal BarItemLinkCollection(object owner) { Owner = owner; PersistInfo = new LinksInfo(this); }
        internal LinksInfo PersistInfo { get; }
        public object Owner { get; }
        public event EventHandler Changed;
        public BarItemLink Add(BarItem item) => Add(item, false);
        public BarItemLink Add(BarItem item, bool beginGroup)
        {
            var l = new BarItemLink(item) { BeginGroup = beginGroup };
            links.Add(l); item.Links.Add(l);
            Changed?.Invoke(this, EventArgs.Empty);
            return l;
        }
        public BarItemLink Add(BarItem item, string keyTip) => Add(item);
        public BarItemLink Insert(int index, BarItem item) { var l = new BarItemLink(item); links.Insert(index, l); item.Links.Add(l); Changed?.Invoke(this, EventArgs.Empty); return l; }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public void Remove(BarItemLink l) { links.Remove(l); l.Item.Links.Remove(l); Changed?.Invoke(this, EventArgs.Empty); }
        public void Remove(BarItem item) { foreach (var l in links.Where(x => x.Item == item).ToList()) Remove(l); }
        public void RemoveAt(int i) => Remove(links[i]);
        public void Clear() { foreach (var l in links) l.Item.Links.Remove(l); links.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
        public int Count => links.Count;
        public BarItemLink this[int i] => links[i];
        public bool Contains(BarItem item) => links.Any(l => l.Item == item);
        public IEnumerator<BarItemLink> GetEnumerator() => links.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => links.GetEnumerator();
    }

    public class BarItems : List<BarItem>
    {
        readonly Action<BarItem> attach;
        internal BarItems(Action<BarItem> attach) { this.attach = attach; }
        public new void Add(BarItem i) { if (Contains(i)) return; base.Add(i); attach(i); }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public BarItem this[string name] => this.FirstOrDefault(i => i.Name == name);
    }

    // Turns item links into tool-strip items; keeps them in step with the items' caption, enabled state and visibility.
    internal static class LinkPresenter
    {
        public static void Fill(ToolStripItemCollection target, IEnumerable<BarItemLink> links, bool large)
        {
            target.Clear();
            foreach (var link in links)
            {
                if (!link.Shown) continue;
                if (link.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(Create(link, large));
            }
        }
        public static ToolStripItem Create(BarItemLink link, bool large)
        {
            var item = link.Item;
            ToolStripItem ti;
            switch (item)
            {
                case BarSubItem sub:
                    var dd = new ToolStripDropDownButton();
                    dd.DropDownOpening += (s, e) => { sub.RaisePopup(); Fill(dd.DropDownItems, sub.ItemLinks, false); };
                    dd.DropDownItems.Add(new ToolStripSeparator());
                    ti = dd; break;
                case BarStaticItem _:
                    ti = new ToolStripLabel(); break;
                case BarEditItem edit:
                    var tb = new ToolStripTextBox { Text = Convert.ToString(edit.EditValue) };
                    if (edit.EditWidth > 0) tb.Width = edit.EditWidth;
                    tb.TextChanged += (s, e) => edit.EditValue = tb.Text;
                    ti = tb; break;
                default:
                    var b = new ToolStripButton(); b.Click += (s, e) => item.PerformClick(link); ti = b; break;
            }
            void update()
            {
                if (!(ti is ToolStripTextBox)) ti.Text = link.Caption;
                else ((ToolStripTextBox)ti).Text = Convert.ToString(((BarEditItem)item).EditValue);
                ti.Enabled = item.Enabled;
                ti.Visible = link.Shown;
                ti.ToolTipText = item.SuperTip?.ToString() ?? item.Hint;
                var img = large ? (item.ImageOptions.LargeImage ?? item.ImageOptions.Image) : (item.ImageOptions.Image ?? item.ImageOptions.LargeImage);
                if (img != null && !(ti is ToolStripTextBox)) { ti.Image = img; ti.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText; ti.TextImageRelation = large ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText; }
                if (ti is ToolStripButton tsb && item is BarButtonItem bb) tsb.Checked = bb.Down;
            }
            update();
            item.Changed += (s, e) => { if (ti.Owner?.IsDisposed == true) return; update(); };
            ti.Tag = link;
            return ti;
        }
    }

    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; } = true;
        public bool DrawDragBorder { get; set; } = true;
        public bool DrawBorder { get; set; } = true;
        public bool UseWholeRow { get; set; }
        public bool MultiLine { get; set; }
        public bool AllowCollapse { get; set; }
    }

    public class Bar : Component, IItemLinksOwner
    {
        bool visible = true;
        internal readonly ToolStrip Strip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden };
        public Bar() { ItemLinks = new BarItemLinkCollection(this); ItemLinks.Changed += (s, e) => Rebuild(); }
        public Bar(BarManager manager, string name) : this() { BarName = name; manager?.Bars.Add(this); }
        public string BarName { get; set; }
        public string Text { get => Strip.Text; set => Strip.Text = value; }
        public BarDockStyle DockStyle { get; set; } = BarDockStyle.Top;
        public BarCanDockStyle CanDockStyle { get; set; } = BarCanDockStyle.All;
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public Point FloatLocation { get; set; }
        public Size FloatSize { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => ItemLinks.PersistInfo;
        public BarOptions OptionsBar { get; } = new BarOptions();
        public StandaloneBarDockControl StandaloneBarDockControl { get; set; }
        public BarManager Manager { get; internal set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool Visible { get => visible; set { visible = value; Strip.Visible = value; } }
        public void AddItem(BarItem item) => ItemLinks.Add(item);
        internal void Rebuild()
        {
            Strip.SuspendLayout();
            LinkPresenter.Fill(Strip.Items, ItemLinks, false);
            Strip.ResumeLayout();
        }
    }
    public class BarAndDockingBarAppearance { public AppearanceObject Normal { get; } = new AppearanceObject(); public AppearanceObject Hovered { get; } = new AppearanceObject(); }
    internal class BarAppearanceHolder : BarAndDockingBarAppearance { }

    public class Bars : List<Bar>
    {
        readonly BarManager owner;
        internal Bars(BarManager o) { owner = o; }
        public new void Add(Bar b) { if (Contains(b)) return; base.Add(b); b.Manager = owner; owner.Place(b); }
        public void AddRange(Bar[] bars) { foreach (var b in bars) Add(b); }
        public Bar this[string name] => this.FirstOrDefault(b => b.BarName == name);
    }

    public class BarDockControl : Panel
    {
        BarManager manager;
        public BarDockControl() { CausesValidation = false; }
        public BarManager Manager { get => manager; set { manager = value; manager?.DockControls.Add(this); } }
        internal void Arrange()
        {
            int h = 0;
            foreach (Control c in Controls) if (c.Visible) h += c.Height;
            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom) Height = h;
        }
    }
    public class StandaloneBarDockControl : BarDockControl
    {

        public bool IsVertical { get; set; }
        public StandaloneBarDockControl() { }
    }
    public class BarDockControls : List<BarDockControl>
    {
        readonly BarManager owner;
        internal BarDockControls(BarManager o) { owner = o; }
        public new void Add(BarDockControl c) { if (Contains(c)) return; base.Add(c); owner.PlaceAll(); }
    }

    public class BarManager : Component, ISupportInitialize
    {
        Control form; int init;
        public BarManager() { Bars = new Bars(this); Items = new BarItems(i => i.Manager = this); DockControls = new BarDockControls(this); }
        public BarManager(IContainer container) : this() { container?.Add(this); }
        public Bars Bars { get; }
        public BarItems Items { get; }
        public BarDockControls DockControls { get; }
        public Control Form { get => form; set { form = value; PlaceAll(); } }
        public int MaxItemId { get; set; }
        public bool AllowCustomization { get; set; } = true;
        public bool AllowQuickCustomization { get; set; } = true;
        public bool AllowShowToolbarsPopup { get; set; } = true;
        public bool AllowMoveBarOnToolbar { get; set; } = true;
        public Bar StatusBar { get; set; }
        public Bar MainMenu { get; set; }
        public object Images { get; set; }
        public object LargeImages { get; set; }
        public Docking.DockManager DockManager { get; set; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public event ItemClickEventHandler ItemClick;
        internal void RaiseItemClick(BarItem i, ItemClickEventArgs e) => ItemClick?.Invoke(this, e);
        public void BeginInit() => init++;
        public void EndInit() { if (--init <= 0) { init = 0; PlaceAll(); } }
        public void BeginUpdate() => init++;
        public void EndUpdate() => EndInit();
        internal void PlaceAll() { if (init == 0) foreach (var b in Bars) Place(b); }
        internal void Place(Bar b)
        {
            if (init > 0) return;
            b.Rebuild();
            BarDockControl target = b.DockStyle == BarDockStyle.Standalone ? b.StandaloneBarDockControl
                : DockControls.FirstOrDefault(d => !(d is StandaloneBarDockControl) && d.Dock == ToDock(b.DockStyle));
            if (target == null) return;
            var old = b.Strip.Parent as BarDockControl;
            if (old != target)
            {
                old?.Controls.Remove(b.Strip);
                b.Strip.Dock = DockStyle.Top;
                if (target.Dock == DockStyle.Left || target.Dock == DockStyle.Right) { b.Strip.Dock = DockStyle.Fill; b.Strip.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow; target.Width = 30; }
                target.Controls.Add(b.Strip);
                b.Strip.VisibleChanged += (s, e) => target.Arrange();
            }
            target.Arrange();
        }
        static DockStyle ToDock(BarDockStyle s) => s switch { BarDockStyle.Left => DockStyle.Left, BarDockStyle.Right => DockStyle.Right, BarDockStyle.Bottom => DockStyle.Bottom, _ => DockStyle.Top };
    }

    public class PopupMenu : Component, IItemLinksOwner, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        readonly ContextMenuStrip strip = new ContextMenuStrip();
        public PopupMenu() { ItemLinks = new BarItemLinkCollection(this); strip.Closed += (s, e) => CloseUp?.Invoke(this, EventArgs.Empty); }
        public PopupMenu(IContainer c) : this() { c?.Add(this); }
        public PopupMenu(BarManager m) : this() { Manager = m; }
        public BarManager Manager { get; set; }
        public Ribbon.RibbonControl Ribbon { get; set; }
        public string Name { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => ItemLinks.PersistInfo;
        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public bool Visible => strip.Visible;
        public event EventHandler Popup;
        public event EventHandler CloseUp;
        public void ShowPopup(Point screenPoint)
        {
            var c = new CancelEventArgs();  if (c.Cancel) return;
            LinkPresenter.Fill(strip.Items, ItemLinks, false);
            Popup?.Invoke(this, EventArgs.Empty);
            strip.Show(screenPoint);
        }
        public void ShowPopup(BarManager m, Point p) { Manager = m; ShowPopup(p); }
    }
}
