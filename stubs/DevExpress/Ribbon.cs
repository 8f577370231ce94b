// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraBars.Ribbon): a ribbon shown as tab pages of tool strips.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;

namespace DevExpress.XtraBars.Ribbon
{
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonControlStyle { Default, Office2007, Office2010, Office2013, MacOffice, Office2019, OfficeUniversal, TabletOffice }
    public enum RibbonControlColorScheme { Default, Yellow, Blue, Green, Orange, DarkBlue, Teal, Red, Purple }
    public enum RibbonCaptionAlignment { Default, Left, Center, Right }
    public enum ReduceOperationBehavior { Single, UntilCanReduce }
    public enum ReduceOperationType { LargeButtons, SmallButtonsWithText, ButtonGroups, Gallery, CollapseGroup, SmallButtons, CollapseItem }
    public enum RibbonPageGroupState { Auto, Expanded, Collapsed }
    public enum RibbonPageGroupItemsLayout { Default, OneRow, TwoRows, ThreeRows }

    public class ReduceOperation
    {
        public ReduceOperationBehavior Behavior { get; set; }
        public RibbonPageGroup Group { get; set; }
        public int ItemLinkIndex { get; set; }
        public int ItemLinksCount { get; set; }
        public ReduceOperationType Operation { get; set; }
    }

    public class RibbonPageGroup : IItemLinksOwner
    {
        string text; bool visible = true;
        public RibbonPageGroup() { ItemLinks = new BarItemLinkCollection(this); ItemLinks.Changed += (s, e) => Page?.Rebuild(); }
        public RibbonPageGroup(string text) : this() { Text = text; }
        public string Text { get => text; set { text = value; Page?.Rebuild(); } }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool Visible { get => visible; set { visible = value; Page?.Rebuild(); } }
        public BarItemLinkCollection ItemLinks { get; }
        public bool ShowCaptionButton { get; set; } = true;
        public bool AllowTextClipping { get; set; } = true;
        public RibbonPageGroupState State { get; set; }
        public RibbonPageGroupItemsLayout ItemsLayout { get; set; }
        public int MergeOrder { get; set; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public RibbonPage Page { get; internal set; }
    }

    public class RibbonPageGroupCollection : List<RibbonPageGroup>
    {
        readonly RibbonPage page;
        internal RibbonPageGroupCollection(RibbonPage p) { page = p; }
        public new void Add(RibbonPageGroup g) { base.Add(g); g.Page = page; page.Rebuild(); }
        public void AddRange(RibbonPageGroup[] gs) { foreach (var g in gs) Add(g); }
        public new void Remove(RibbonPageGroup g) { base.Remove(g); g.Page = null; page.Rebuild(); }
        public RibbonPageGroup this[string name] => this.FirstOrDefault(g => g.Name == name || g.Text == name);
    }

    public class RibbonPage : Component
    {
        string text; bool visible = true;
        internal readonly TabPage Tab = new TabPage();
        internal readonly ToolStrip Strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden, ImageScalingSize = new Size(32, 32), AutoSize = false };
        public RibbonPage() { Groups = new RibbonPageGroupCollection(this); Tab.Controls.Add(Strip); }
        public RibbonPage(string text) : this() { Text = text; }
        public string Text { get => text; set { text = value; Tab.Text = value; } }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool Visible { get => visible; set { visible = value; Ribbon?.RebuildTabs(); } }
        public RibbonPageGroupCollection Groups { get; }
        public List<ReduceOperation> ReduceOperations { get; } = new List<ReduceOperation>();
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public RibbonControl Ribbon { get; internal set; }
        internal void Rebuild()
        {
            Strip.SuspendLayout();
            Strip.Items.Clear();
            foreach (var g in Groups)
            {
                if (!g.Visible) continue;
                if (Strip.Items.Count > 0) Strip.Items.Add(new ToolStripSeparator());
                var tmp = new ToolStrip();
                LinkPresenter.Fill(tmp.Items, g.ItemLinks, true);
                var items = tmp.Items.Cast<ToolStripItem>().ToList();
                foreach (var i in items) Strip.Items.Add(i);
            }
            Strip.ResumeLayout();
        }
    }

    public class RibbonPageCollection : List<RibbonPage>
    {
        readonly RibbonControl owner;
        internal RibbonPageCollection(RibbonControl o) { owner = o; }
        public new void Add(RibbonPage p) { base.Add(p); p.Ribbon = owner; p.Rebuild(); owner.RebuildTabs(); }
        public void AddRange(RibbonPage[] ps) { foreach (var p in ps) Add(p); }
        public new void Remove(RibbonPage p) { base.Remove(p); p.Ribbon = null; owner.RebuildTabs(); }
        public RibbonPage this[string text] => this.FirstOrDefault(p => p.Text == text || p.Name == text);
    }

    public class RibbonQuickAccessToolbar { public bool ShowCustomizeItem { get; set; } = true; public BarItemLinkCollection ItemLinks { get; internal set; } }

    public class RibbonCustomizationMenuEventArgs : EventArgs
    {
        public RibbonCustomizationMenuEventArgs(BarItemLink link) { Link = link; }
        public BarItemLink Link { get; }
        public bool ShowCustomizationMenu { get; set; } = true;
    }
    public delegate void RibbonCustomizationMenuEventHandler(object sender, RibbonCustomizationMenuEventArgs e);

    public class RibbonControl : Control, ISupportInitialize
    {
        readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        readonly ToolStrip quick = new ToolStrip { Dock = DockStyle.Top, GripStyle = ToolStripGripStyle.Hidden };
        bool rebuilding;
        public RibbonControl()
        {
            Pages = new RibbonPageCollection(this);
            Items = new BarItems(i => i.Ribbon = this);
            ExpandCollapseItem = new BarButtonItem { Name = "ExpandCollapseItem", Visibility = BarItemVisibility.Never };
            Items.Add(ExpandCollapseItem);
            QuickToolbarItemLinks = new BarItemLinkCollection(this);
            QuickToolbarItemLinks.Changed += (s, e) => { LinkPresenter.Fill(quick.Items, QuickToolbarItemLinks, false); quick.Visible = quick.Items.Cast<ToolStripItem>().Any(i => i.Available); };
            Toolbar.ItemLinks = QuickToolbarItemLinks;
            quick.Visible = false;
            Dock = DockStyle.Top; Height = 128;
            Controls.Add(tabs); Controls.Add(quick);
            tabs.SelectedIndexChanged += (s, e) => { if (!rebuilding) {  SelectedPageChanged?.Invoke(this, EventArgs.Empty); } };
            tabs.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) { var a = new RibbonCustomizationMenuEventArgs(null); ShowCustomizationMenu?.Invoke(this, a); } };
        }
        public RibbonPageCollection Pages { get; }
        public BarItems Items { get; }
        public BarButtonItem ExpandCollapseItem { get; }
        public BarItemLinkCollection QuickToolbarItemLinks { get; }
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();
        public int MaxItemId { get; set; }
        public bool AllowCustomization { get; set; }
        public ImageOptions ApplicationButtonImageOptions { get; } = new ImageOptions();
        public RibbonControlColorScheme ColorScheme { get; set; }
        public DefaultBoolean DrawGroupCaptions { get; set; }
        public DefaultBoolean DrawGroupsBorderMode { get; set; }
        public RibbonCaptionAlignment RibbonCaptionAlignment { get; set; }
        public RibbonControlStyle RibbonStyle { get; set; }
        public DefaultBoolean ShowApplicationButton { get; set; }
        public bool ShowCategoryInCaption { get; set; } = true;
        public DefaultBoolean ShowExpandCollapseButton { get; set; }
        public bool ShowToolbarCustomizeItem { get; set; } = true;
        public object Images { get; set; }
        public object LargeImages { get; set; }
        public bool Minimized { get => tabs.Height < 40 && Height < 40; set { Height = value ? 48 : 128; } }
        public RibbonPage SelectedPage
        {
            get => Pages.FirstOrDefault(p => p.Tab == tabs.SelectedTab);
            set { if (value != null && tabs.TabPages.Contains(value.Tab)) tabs.SelectedTab = value.Tab; }
        }
        public event EventHandler SelectedPageChanged;
        public event ItemClickEventHandler ItemClick;
        public event RibbonCustomizationMenuEventHandler ShowCustomizationMenu;
        internal void RaiseItemClick(BarItem i, ItemClickEventArgs e) => ItemClick?.Invoke(this, e);
        internal void RebuildTabs()
        {
            var sel = SelectedPage;
            rebuilding = true;
            tabs.TabPages.Clear();
            foreach (var p in Pages) if (p.Visible) tabs.TabPages.Add(p.Tab);
            rebuilding = false;
            if (sel != null && sel.Visible) SelectedPage = sel;
        }
        public void BeginInit() { }
        public void EndInit() { foreach (var p in Pages) p.Rebuild(); RebuildTabs(); }
    }

    public class RibbonForm : XtraForm
    {
        RibbonControl ribbon;
        public RibbonControl Ribbon { get => ribbon; set { ribbon = value; } }
        public DefaultBoolean AllowDraggingByPageCategory { get; set; }
        protected override void OnLoad(EventArgs e)
        {
            ribbon?.EndInit();
            base.OnLoad(e);
        }
    }
}
