// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraBars.Docking, .Navigation, .Alerter, XtraSplashScreen, XtraWaitForm).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;

namespace DevExpress.XtraBars.Docking
{
    public enum DockVisibility { Visible, Hidden, AutoHide }
    public enum DockingStyle { Float, Top, Bottom, Left, Right, Fill }

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(DXPopupMenu menu, DockPanel panel) { Menu = menu; Panel = panel; }
        public DXPopupMenu Menu { get; }
        public DockPanel Panel { get; }
        public bool Cancel { get; set; }
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
    public class DockPanelEventArgs : EventArgs { public DockPanelEventArgs(DockPanel p) { Panel = p; } public DockPanel Panel { get; } }
    public delegate void DockPanelEventHandler(object sender, DockPanelEventArgs e);
    public class VisibilityChangedEventArgs : DockPanelEventArgs { public VisibilityChangedEventArgs(DockPanel p, DockVisibility v, DockVisibility old) : base(p) { Visibility = v; OldVisibility = old; } public DockVisibility Visibility { get; } public DockVisibility OldVisibility { get; } }
    public delegate void VisibilityChangedEventHandler(object sender, VisibilityChangedEventArgs e);

    public class ControlContainer : Panel { }
    public class DockPanelOptions { public bool ShowCloseButton { get; set; } = true; public bool ShowAutoHideButton { get; set; } = true; }
    public class DockingOptions { public bool ShowCloseButton { get; set; } = true; public bool ShowAutoHideButton { get; set; } = true; }

    // A docked panel: a caption strip with a close button over its control container.
    public class DockPanel : Panel
    {
        readonly Label caption = new Label { Dock = DockStyle.Top, Height = 20, TextAlign = ContentAlignment.MiddleLeft, BackColor = SystemColors.ActiveCaption, ForeColor = SystemColors.ActiveCaptionText };
        DockVisibility vis = DockVisibility.Visible; DockingStyle dock = DockingStyle.Left;
        public DockPanel()
        {
            var close = new Button { Text = "×", Dock = DockStyle.Right, Width = 20, FlatStyle = FlatStyle.Flat };
            close.Click += (s, e) => Close();
            caption.Controls.Add(close);
            base.Controls.Add(caption);
        }
        // The designer adds its own container; it fills the panel under the caption.
        public ControlContainer ControlContainer { get { var c = Controls.OfType<ControlContainer>().FirstOrDefault(); if (c == null) Controls.Add(c = new ControlContainer()); return c; } }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (e.Control is ControlContainer c) { c.Dock = DockStyle.Fill; c.BringToFront(); } }
        public override string Text { get => caption.Text; set { caption.Text = value; base.Text = value; } }
        public new DockingStyle Dock { get => dock; set { dock = value; base.Dock = value switch { DockingStyle.Top => DockStyle.Top, DockingStyle.Bottom => DockStyle.Bottom, DockingStyle.Right => DockStyle.Right, DockingStyle.Fill => DockStyle.Fill, DockingStyle.Left => DockStyle.Left, _ => DockStyle.None }; } }
        public Guid ID { get; set; } = Guid.NewGuid();
        public DockPanelOptions Options { get; } = new DockPanelOptions();
        public Size FloatSize { get; set; }
        public Point FloatLocation { get; set; }
        public int Index { get; set; }
        public DockManager DockManager { get; internal set; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string Hint { get; set; }
        public DockVisibility Visibility
        {
            get => vis;
            set
            {
                if (vis == value) return; var old = vis; vis = value;
                base.Visible = value != DockVisibility.Hidden;
            }
        }
        public new bool Visible { get => vis != DockVisibility.Hidden; set => Visibility = value ? DockVisibility.Visible : DockVisibility.Hidden; }
        public void Close() { Visibility = DockVisibility.Hidden; }
        public void Show() => Visibility = DockVisibility.Visible;
        public new void Hide() => Visibility = DockVisibility.Hidden;
        public void Restore() => Show();
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); }
        internal void ShowMenu(Point p)
        {
            var m = new DXPopupMenu();
            m.Items.Add(new DXMenuItem("Close", (s, e) => Close()));
            var a = new PopupMenuShowingEventArgs(m, this);
            DockManager?.RaisePopupMenuShowing(a);
            if (a.Cancel) return;
            var strip = m.ToStrip(); if (strip.Items.Count > 0) strip.Show(this, p);
        }
        internal Label CaptionLabel => caption;
    }

    public class DockPanelCollection : List<DockPanel>
    {
        public DockPanel this[string name] => this.FirstOrDefault(p => p.Name == name || p.Text == name);
    }

    public class DockManager : Component, ISupportInitialize
    {
        Control form;
        public DockManager() { }
        public DockManager(IContainer c) { c?.Add(this); }
        public Control Form { get => form; set { form = value; } }
        public DockPanelCollection RootPanels { get; } = new DockPanelCollection();
        public DockPanelCollection Panels { get; } = new DockPanelCollection();
        public DockingOptions DockingOptions { get; } = new DockingOptions();
        public object Images { get; set; }
        public BarManager MenuManager { get; set; }
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        internal void RaisePopupMenuShowing(PopupMenuShowingEventArgs e) => PopupMenuShowing?.Invoke(this, e);
        public void BeginInit() { }
        public void EndInit()
        {
            foreach (var p in RootPanels) Register(p);
        }
        void Register(DockPanel p)
        {
            if (Panels.Contains(p)) return;
            Panels.Add(p); p.DockManager = this;
            p.CaptionLabel.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) p.ShowMenu(e.Location); };
            if (p.Parent == null && form != null) form.Controls.Add(p);
        }
    }
}

namespace DevExpress.XtraBars.Navigation
{
    public class NavigationPageBase : TabPage
    {
        public string Caption { get => Text; set => Text = value; }
        public string PageText { get => Text; set => Text = value; }
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public Padding BackgroundPadding { get; set; }
    }
    public class TabNavigationPage : NavigationPageBase { }
    public class SelectedPageChangedEventArgs : EventArgs { public SelectedPageChangedEventArgs(NavigationPageBase o, NavigationPageBase n) { OldPage = o; Page = n; } public NavigationPageBase OldPage { get; } public NavigationPageBase Page { get; } }
    public delegate void SelectedPageChangedEventHandler(object sender, SelectedPageChangedEventArgs e);
    public class NavigationPageCollection : List<NavigationPageBase>
    {
        readonly TabPane owner;
        internal NavigationPageCollection(TabPane o) { owner = o; }
        public new void Add(NavigationPageBase p) { base.Add(p); owner.TabPages.Add(p); }
        public void AddRange(NavigationPageBase[] ps) { foreach (var p in ps) Add(p); }
    }
    public class TabPane : TabControl, ISupportInitialize
    {
        NavigationPageBase last;
        public TabPane() { Pages = new NavigationPageCollection(this); }
        public NavigationPageCollection Pages { get; }
        public new NavigationPageBase SelectedPage { get => SelectedTab as NavigationPageBase; set => SelectedTab = value; }
        public int SelectedPageIndex { get => SelectedIndex; set => SelectedIndex = value; }
        public Size RegularSize { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public event SelectedPageChangedEventHandler SelectedPageChanged;
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            SelectedPageChanged?.Invoke(this, new SelectedPageChangedEventArgs(last, SelectedPage));
            last = SelectedPage;
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraBars.Alerter
{
    public enum AlertFormLocation { TopLeft, TopRight, BottomLeft, BottomRight }
    public class AlertControl : Component
    {
        public AlertControl() { }
        public AlertControl(IContainer c) { c?.Add(this); }
        public int AutoFormDelay { get; set; } = 7000;
        public AlertFormLocation FormLocation { get; set; } = AlertFormLocation.BottomRight;
        public bool AllowHtmlText { get; set; }
        public bool ShowCloseButton { get; set; } = true;
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public List<Form> AlertForms { get; } = new List<Form>();
        // Shows a small window with the caption and the text near a corner of the screen; it closes itself after AutoFormDelay.
        public void Show(Form owner, string caption, string text) => Show(owner, caption, text, null);
        public void Show(Form owner, string caption, string text, Image image)
        {
            var f = new Form { Text = caption ?? "", FormBorderStyle = FormBorderStyle.FixedToolWindow, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, Size = new Size(320, 120), TopMost = true };
            f.Controls.Add(new Label { Text = text ?? "", Dock = DockStyle.Fill, Padding = new Padding(8), Image = image, ImageAlign = ContentAlignment.MiddleLeft });
            var wa = owner != null && owner.IsHandleCreated ? Screen.FromControl(owner).WorkingArea : Screen.PrimaryScreen.WorkingArea;
            int x = FormLocation == AlertFormLocation.TopLeft || FormLocation == AlertFormLocation.BottomLeft ? wa.Left : wa.Right - f.Width;
            int y = FormLocation == AlertFormLocation.TopLeft || FormLocation == AlertFormLocation.TopRight ? wa.Top : wa.Bottom - f.Height;
            f.Location = new Point(x, y);
            var t = new Timer { Interval = Math.Max(1, AutoFormDelay) };
            t.Tick += (s, e) => { t.Stop(); t.Dispose(); f.Close(); };
            f.FormClosed += (s, e) => AlertForms.Remove(f);
            AlertForms.Add(f);
            
            if (owner != null && owner.IsHandleCreated) f.Show(owner); else f.Show();
            t.Start();
        }
    }
}

namespace DevExpress.XtraWaitForm
{
    // A progress panel: a caption line and a description line.
    public class ProgressPanel : Control
    {
        readonly Label cap = new Label { Dock = DockStyle.Top, Height = 20, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        readonly Label desc = new Label { Dock = DockStyle.Top, Height = 20 };
        public ProgressPanel() { Controls.Add(desc); Controls.Add(cap); Size = new Size(250, 60); }
        public string Caption { get => cap.Text; set => cap.Text = value; }
        public string Description { get => desc.Text; set => desc.Text = value; }
        public bool ShowCaption { get => cap.Visible; set => cap.Visible = value; }
        public bool ShowDescription { get => desc.Visible; set => desc.Visible = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
    }
    public class WaitForm : XtraForm
    {
        public WaitForm() { FormBorderStyle = FormBorderStyle.None; StartPosition = FormStartPosition.CenterParent; ShowInTaskbar = false; TopMost = true; }
        public virtual void SetCaption(string caption) { }
        public virtual void SetDescription(string description) { }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    // Shows the wait form the code names, without a thread of its own; commands from other threads are passed through Invoke.
    public class SplashScreenManager : Component
    {
        readonly Form parent; readonly Type formType; XtraWaitForm.WaitForm form;
        public SplashScreenManager() { }
        public SplashScreenManager(IContainer c) { c?.Add(this); }
        public SplashScreenManager(Form parentForm, Type waitFormType, bool useFadeIn, bool useFadeOut) { parent = parentForm; formType = waitFormType; }
        public SplashScreenManager(Form parentForm, Type waitFormType, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened) : this(parentForm, waitFormType, useFadeIn, useFadeOut) { }
        public static SplashScreenManager Default { get; private set; }
        public string ActiveSplashFormTypeInfo => formType?.FullName;
        public bool IsSplashFormVisible => form != null && !form.IsDisposed && form.Visible;
        public void ShowWaitForm()
        {
            if (IsSplashFormVisible) throw new InvalidOperationException("Splash form has already been displayed.");
            form = (XtraWaitForm.WaitForm)Activator.CreateInstance(formType);
            if (parent != null && parent.IsHandleCreated && parent.Visible)
            {
                form.StartPosition = FormStartPosition.Manual;
                form.Location = new Point(parent.Left + (parent.Width - form.Width) / 2, parent.Top + (parent.Height - form.Height) / 2);
            }
            else form.StartPosition = FormStartPosition.CenterScreen;
            Default = this;
            form.Show();
            form.Refresh();
        }
        public void CloseWaitForm()
        {
            var f = form; form = null;
            if (Default == this) Default = null;
            if (f == null || f.IsDisposed) return;
            Run(f, () => f.Close());
        }
        public void SetWaitFormCaption(string caption) { var f = form; if (f != null) Run(f, () => { f.SetCaption(caption); f.Refresh(); }); }
        public void SetWaitFormDescription(string d) { var f = form; if (f != null) Run(f, () => { f.SetDescription(d); f.Refresh(); }); }
        public void SendCommand(Enum cmd, object arg) { var f = form; if (f != null) Run(f, () => f.ProcessCommand(cmd, arg)); }
        static void Run(Form f, Action a)
        {
            if (f.IsDisposed) return;
            if (f.InvokeRequired) { try { f.BeginInvoke(a); } catch (InvalidOperationException) { } } else a();
        }
        static Form opened;
    }
}
