// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraEditors and .Controls): editors on plain WinForms controls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ellipsis, Combo, Minus, Plus, OK, Delete, Undo, Redo, Search, Clear, DropDown, SpinUp, SpinDown, SpinRight, SpinLeft, Separator }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum PictureSizeMode { Clip, Stretch, Zoom, StretchHorizontal, StretchVertical, Squeeze }

    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public EditorButton(ButtonPredefines kind, string caption) { Kind = kind; Caption = caption; }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public int Width { get; set; } = -1;
        public string ToolTip { get; set; }
        public Image Image { get; set; }
        public EditorButtonImageOptions ImageOptions { get; } = new EditorButtonImageOptions();
        public StateAppearances Appearance { get; } = new StateAppearances();
        public int Index { get; internal set; }
        internal string Display => !string.IsNullOrEmpty(Caption) ? Caption : Kind switch
        {
            ButtonPredefines.Combo or ButtonPredefines.DropDown or ButtonPredefines.Down => "▼",
            ButtonPredefines.Ellipsis => "...", ButtonPredefines.Minus => "-", ButtonPredefines.Plus => "+",
            ButtonPredefines.Close or ButtonPredefines.Delete or ButtonPredefines.Clear => "×",
            ButtonPredefines.Redo => "↷", ButtonPredefines.Undo => "↶", ButtonPredefines.OK => "OK", _ => "…"
        };
    }
    public class EditorButtonImageOptions { public Image Image { get; set; } public int ImageIndex { get; set; } = -1; public HorzAlignment Location { get; set; } }
    public class EditorButtonCollection : List<EditorButton>
    {
        public event EventHandler Changed;
        public new void Add(EditorButton b) { b.Index = Count; base.Add(b); Changed?.Invoke(this, EventArgs.Empty); }
        public new void AddRange(IEnumerable<EditorButton> bs) { foreach (var b in bs) Add(b); }
        public new void Clear() { base.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class ButtonPressedEventArgs : EventArgs { public ButtonPressedEventArgs(EditorButton b) { Button = b; } public EditorButton Button { get; } }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);
    public class ChangingEventArgs : CancelEventArgs
    {
        public ChangingEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; set; }
    }
    public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);
    public class BeforeShowMenuEventArgs : EventArgs
    {
        public BeforeShowMenuEventArgs(Utils.Menu.DXPopupMenu menu) { Menu = menu; }
        public Utils.Menu.DXPopupMenu Menu { get; }
        public Point Location { get; set; }
    }
    public delegate void BeforeShowMenuEventHandler(object sender, BeforeShowMenuEventArgs e);
    public class CloseUpEventArgs : EventArgs { public CloseUpEventArgs(object v) { Value = v; AcceptValue = true; } public object Value { get; set; } public bool AcceptValue { get; set; } }
    public delegate void CloseUpEventHandler(object sender, CloseUpEventArgs e);
    public class QueryDisplayTextEventArgs : EventArgs { public QueryDisplayTextEventArgs(object v, string text) { EditValue = v; DisplayText = text; } public object EditValue { get; } public string DisplayText { get; set; } }
    public delegate void QueryDisplayTextEventHandler(object sender, QueryDisplayTextEventArgs e);
    public class ComboBoxItemCollection : IList
    {
        readonly List<object> list = new List<object>();
        public event EventHandler Changed;
        void Fire() => Changed?.Invoke(this, EventArgs.Empty);
        public int Add(object o) { list.Add(o); Fire(); return list.Count - 1; }
        public void AddRange(ICollection os) { foreach (var o in os) list.Add(o); Fire(); }
        public void Clear() { list.Clear(); Fire(); }
        public void Remove(object o) { list.Remove(o); Fire(); }
        public void RemoveAt(int i) { list.RemoveAt(i); Fire(); }
        public void Insert(int i, object o) { list.Insert(i, o); Fire(); }
        public int IndexOf(object o) => list.IndexOf(o);
        public bool Contains(object o) => list.Contains(o);
        public int Count => list.Count;
        public object this[int i] { get => list[i]; set { list[i] = value; Fire(); } }
        public void BeginUpdate() { }
        public void EndUpdate() => Fire();
        internal int FindIndex(Predicate<object> p) => list.FindIndex(p);
        public bool IsReadOnly => false;
        public bool IsFixedSize => false;
        public object SyncRoot => this;
        public bool IsSynchronized => false;
        public void CopyTo(Array a, int i) => ((ICollection)list).CopyTo(a, i);
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }
    public class CheckedListBoxItem
    {
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(object value) { Value = value; }
        public CheckedListBoxItem(object value, bool isChecked) { Value = value; CheckState = isChecked ? CheckState.Checked : CheckState.Unchecked; }
        public CheckedListBoxItem(object value, string description) { Value = value; Description = description; }
        public CheckedListBoxItem(object value, string description, CheckState state) { Value = value; Description = description; CheckState = state; }
        public object Value { get; set; }
        public string Description { get; set; }
        public CheckState CheckState { get; set; }
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public override string ToString() => Description ?? Convert.ToString(Value);
    }
    public class CheckedListBoxItemCollection : List<CheckedListBoxItem>
    {
        public event EventHandler Changed;
        public void Add(object value) => Add(value as CheckedListBoxItem ?? new CheckedListBoxItem(value));
        public void Add(object value, bool isChecked) => Add(new CheckedListBoxItem(value, isChecked));
        public void Add(object value, string description) => Add(new CheckedListBoxItem(value, description));
        public new void Add(CheckedListBoxItem i) { base.Add(i); Changed?.Invoke(this, EventArgs.Empty); }
        public new void AddRange(IEnumerable<CheckedListBoxItem> items) { base.AddRange(items); Changed?.Invoke(this, EventArgs.Empty); }
        public new void Clear() { base.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.XtraEditors
{
    public class XtraForm : Form { public AppearanceObject Appearance { get; } = new AppearanceObject(); }
    public class XtraUserControl : UserControl { public AppearanceObject Appearance { get; } = new AppearanceObject(); }

    public class ImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object Images { get; set; }
    }
    public class SimpleButtonImageOptions : ImageOptions { }

    public class SimpleButton : Button
    {
        public SimpleButton() { FlatStyle = FlatStyle.Standard; Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        public new StateAppearances Appearance { get; } = new StateAppearances();
        public AppearanceObject AppearanceHovered => Appearance.Hovered;
        public AppearanceObject AppearancePressed => Appearance.Pressed;
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public new Image Image { get => base.Image; set { base.Image = value; ImageOptions.Image = value; } }
        public BorderStyles ButtonStyle { get; set; }
        public bool AllowFocus { get; set; } = true;
        public SuperToolTip SuperTip { get; set; }
        public string ToolTip { get; set; }
        public DialogResult DialogResultValue { get => DialogResult; set => DialogResult = value; }
        protected override void OnCreateControl() { base.OnCreateControl(); if (base.Image == null && ImageOptions.Image != null) base.Image = ImageOptions.Image; if (base.Image != null) TextImageRelation = TextImageRelation.ImageBeforeText; }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public LabelAutoSizeMode AutoSizeMode { get => AutoSize ? LabelAutoSizeMode.Default : LabelAutoSizeMode.None; set => AutoSize = value != LabelAutoSizeMode.None; }

        public ImageOptions ImageOptions { get; } = new ImageOptions();

    }
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }

    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public PanelControl() { Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public new BorderStyles BorderStyle { get => bs; set { bs = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; } }
        BorderStyles bs = BorderStyles.Default;
        public LookAndFeelHolder LookAndFeel { get; } = new LookAndFeelHolder();
    }
    public class LookAndFeelHolder { public bool UseDefaultLookAndFeel { get; set; } = true; public bool UseWindowsXPTheme { get; set; } }

    public class GroupControl : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public GroupControl() { Appearance.Changed += (s, e) => Appearance.ApplyTo(this); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public bool ShowCaption { get; set; } = true;
        public BorderStyles BorderStyle { get; set; }
    }

    public class SplitGroupPanel : Panel
    {

        public bool ShowCaption { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public enum SplitFixedPanel { None, Panel1, Panel2 }
    public enum SplitPanelVisibility { Both, Panel1, Panel2 }
    public class SplitContainerControl : Control, ISupportInitialize
    {
        readonly SplitContainer split = new SplitContainer { Dock = DockStyle.Fill };
        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel { Dock = DockStyle.Fill };
            Panel2 = new SplitGroupPanel { Dock = DockStyle.Fill };
            split.Panel1.Controls.Add(Panel1); split.Panel2.Controls.Add(Panel2);
            Controls.Add(split);
        }
        public SplitGroupPanel Panel1 { get; }
        public SplitGroupPanel Panel2 { get; }
        public bool Horizontal { get => split.Orientation == Orientation.Vertical; set => split.Orientation = value ? Orientation.Vertical : Orientation.Horizontal; }
        public int SplitterPosition { get => split.SplitterDistance; set { try { split.SplitterDistance = Math.Max(0, value); } catch (Exception) { } } }
        public SplitFixedPanel FixedPanel { get => (SplitFixedPanel)split.FixedPanel; set => split.FixedPanel = (FixedPanel)value; }
        public SplitPanelVisibility PanelVisibility { get => pv; set { pv = value; split.Panel1Collapsed = value == SplitPanelVisibility.Panel2; split.Panel2Collapsed = value == SplitPanelVisibility.Panel1; } }
        SplitPanelVisibility pv;
        public bool Collapsed { get => split.Panel1Collapsed || split.Panel2Collapsed; set { if (FixedPanel == SplitFixedPanel.Panel2) split.Panel2Collapsed = value; else split.Panel1Collapsed = value; } }
        public bool IsSplitterFixed { get => split.IsSplitterFixed; set => split.IsSplitterFixed = value; }
        public bool ShowCaption { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SplitterControl : Splitter { public AppearanceObject Appearance { get; } = new AppearanceObject(); }

    public class PictureEdit : PictureBox, ISupportInitialize
    {
        public RepositoryItemPictureEdit Properties { get; } = new RepositoryItemPictureEdit();
        public object EditValue { get => Image; set => Image = value as Image; }
        public void BeginInit() { } public void EndInit() { }
    }

    // Base of the text-like editors: a container with an inner WinForms control and a row of buttons.
    public class BaseEdit : Control, ISupportInitialize
    {
        protected object editValue;
        bool settingValue;
        internal RepositoryItem props;
        public BaseEdit() { Size = new Size(100, 20); }
        public virtual object EditValue
        {
            get => editValue;
            set
            {
                if (settingValue || Equals(editValue, value)) { editValue = value; return; }
                var ch = new ChangingEventArgs(editValue, value);
                EditValueChanging?.Invoke(this, ch);
                if (ch.Cancel) { ShowValue(); return; }
                editValue = ch.NewValue; settingValue = true;
                try { ShowValue(); OnEditValueChanged(); } finally { settingValue = false; }
            }
        }
        protected virtual void ShowValue() { }
        protected virtual void OnEditValueChanged() { EditValueChanged?.Invoke(this, EventArgs.Empty); }
        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public bool IsModified { get; set; }
        public bool ReadOnly { get => props.ReadOnly; set => props.ReadOnly = value; }
        public void BeginInit() { }
        public void EndInit() { }
        public StateAppearances Appearance => props.Appearance;
        public BorderStyles BorderStyle { get => props.BorderStyle; set => props.BorderStyle = value; }
        public SuperToolTip SuperTip { get; set; }
        public string ToolTip { get; set; }
        public void SelectAll() { if (this is TextEdit t) t.box.SelectAll(); }
        public virtual void ClosePopup() { }
        public virtual void ShowPopup() { }
        public object OldEditValue { get; internal set; }
    }

    public class TextEdit : BaseEdit
    {
        internal readonly TextBox box = new TextBox { Dock = DockStyle.Fill, BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle };
        readonly FlowLayoutPanel buttonsPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false, Padding = Padding.Empty, Margin = Padding.Empty };
        public TextEdit() : this(new RepositoryItemTextEdit()) { }
        protected TextEdit(RepositoryItem p)
        {
            props = p;
            Controls.Add(box); Controls.Add(buttonsPanel);
            box.TextChanged += (s, e) => { if (!showing) { IsModified = true; EditValue = box.Text; } OnTextChanged(e); };
            box.KeyDown += (s, e) => { props.RaiseKeyDown(this, e); OnKeyDown(e); };
            box.KeyUp += (s, e) => { props.RaiseKeyUp(this, e); OnKeyUp(e); };
            box.KeyPress += (s, e) => { props.RaiseKeyPress(this, e); OnKeyPress(e); };
            box.LostFocus += (s, e) => OnLostFocus(e);
            box.GotFocus += (s, e) => OnGotFocus(e);
            box.Click += (s, e) => OnClick(e);
            box.DoubleClick += (s, e) => OnDoubleClick(e);
            box.MouseDown += (s, e) => OnMouseDown(e);
            box.MouseUp += (s, e) => OnMouseUp(e);
            box.ContextMenuStrip = new ContextMenuStrip();
            box.ContextMenuStrip.Opening += (s, e) => ShowTextMenu(e);
            p.Changed += (s, e) => ApplyProperties();
            ApplyProperties();
        }
        // Content serialization lets VB code write "Handles Edit.Properties.SomeEvent".
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)props;
        bool showing;
        public override string Text { get => box.Text; set { box.Text = value ?? ""; } }
        public override object EditValue { get => base.EditValue; set => base.EditValue = value; }
        protected override void ShowValue()
        {
            showing = true;
            try { box.Text = DisplayText; } finally { showing = false; }
        }
        public virtual string DisplayText => Convert.ToString(editValue);
        internal TextBox InnerTextBox => box;
        void ShowTextMenu(CancelEventArgs e)
        {
            var menu = new Utils.Menu.DXPopupMenu();
            foreach (var (cap, act) in new (string, Action)[] { ("Cut", box.Cut), ("Copy", box.Copy), ("Paste", box.Paste), ("Select All", box.SelectAll) })
                menu.Items.Add(new Utils.Menu.DXMenuItem(cap, (s, a) => act()));
            var args = new BeforeShowMenuEventArgs(menu);
            props.RaiseBeforeShowMenu(this, args);
            var strip = menu.ToStrip();
            if (strip.Items.Count == 0) { e.Cancel = true; return; }
            box.ContextMenuStrip.Items.Clear();
            while (strip.Items.Count > 0) box.ContextMenuStrip.Items.Add(strip.Items[0]);
        }
        protected virtual void ApplyProperties()
        {
            var p = Properties;
            box.ReadOnly = p.ReadOnly || p.TextEditStyle != TextEditStyles.Standard;
            box.Visible = p.TextEditStyle != TextEditStyles.HideTextEditor;
            if (p.MaxLength > 0) box.MaxLength = p.MaxLength;
            box.UseSystemPasswordChar = p.UseSystemPasswordChar;
            if (p.PasswordChar != '\0') box.PasswordChar = p.PasswordChar;
            box.HideSelection = p.HideSelection;
            p.Appearance.ApplyTo(box);
            box.TextAlign = p.Appearance.TextOptions.HAlignment == HorzAlignment.Center ? HorizontalAlignment.Center : p.Appearance.TextOptions.HAlignment == HorzAlignment.Far ? HorizontalAlignment.Right : HorizontalAlignment.Left;
            buttonsPanel.Controls.Clear();
            if (p is RepositoryItemButtonEdit be)
                foreach (var b in be.Buttons)
                {
                    if (!b.Visible) continue;
                    var btn = new Button { Text = b.Display, Enabled = b.Enabled, AutoSize = true, Margin = Padding.Empty, MinimumSize = new Size(20, 0), Height = Height, FlatStyle = FlatStyle.System };
                    var eb = b; btn.Click += (s, e) => PressButton(eb);
                    buttonsPanel.Controls.Add(btn);
                }
        }
        public virtual void PressButton(EditorButton b)
        {
            var args = new ButtonPressedEventArgs(b);
            (props as RepositoryItemButtonEdit)?.RaiseButtonClick(this, args);
            OnButtonPressed(b);
        }
        protected virtual void OnButtonPressed(EditorButton b) { }
        public int SelectionStart { get => box.SelectionStart; set => box.SelectionStart = value; }
        public int SelectionLength { get => box.SelectionLength; set => box.SelectionLength = value; }
        public string SelectedText { get => box.SelectedText; set => box.SelectedText = value; }
        public new bool Focus() => box.Focus();
        public void Select(int start, int length) => box.Select(start, length);
        public void Undo() => box.Undo();
        public event ButtonPressedEventHandler ButtonClick { add => ((RepositoryItemButtonEdit)props).ButtonClick += value; remove => ((RepositoryItemButtonEdit)props).ButtonClick -= value; }
        public int MaxLength { get => box.MaxLength; set => box.MaxLength = value; }
    }

    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() : base(new RepositoryItemButtonEdit()) { }
        protected ButtonEdit(RepositoryItem p) : base(p) { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)props;
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() : base(new RepositoryItemMemoEdit()) { box.Multiline = true; box.ScrollBars = ScrollBars.Vertical; box.AcceptsReturn = true; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)props;
        public string[] Lines { get => box.Lines; set => box.Lines = value; }
    }

    public class ComboBoxEdit : ButtonEdit
    {
        readonly ContextMenuStrip drop = new ContextMenuStrip();
        public ComboBoxEdit() : this(new RepositoryItemComboBox()) { }
        protected ComboBoxEdit(RepositoryItem p) : base(p) { InnerTextBox.Click += (s, e) => { if (Properties.TextEditStyle != TextEditStyles.Standard) ShowPopup(); }; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)props;
        protected override void OnButtonPressed(EditorButton b) { if (b.Kind == ButtonPredefines.Combo || b.Kind == ButtonPredefines.DropDown) ShowPopup(); }
        public override void ShowPopup()
        {
            if (Properties.ReadOnly) return;
            drop.Items.Clear();
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                int idx = i; var mi = new ToolStripMenuItem(ItemText(Properties.Items[i])) { Checked = i == SelectedIndex };
                mi.Click += (s, e) => { var c = new CloseUpEventArgs(Properties.Items[idx]); CloseUp?.Invoke(this, c); Properties.RaiseCloseUp(this, c); if (c.AcceptValue) SelectedIndex = Properties.Items.IndexOf(c.Value) >= 0 ? Properties.Items.IndexOf(c.Value) : idx; };
                drop.Items.Add(mi);
            }
            
            if (drop.Items.Count > 0) drop.Show(this, new Point(0, Height));
            Popup?.Invoke(this, EventArgs.Empty);
        }
        public override void ClosePopup() { drop.Close(); }
        string ItemText(object item) { var e = new CustomItemDisplayTextEventArgs { Item = item, Value = item, DisplayText = Convert.ToString(item) }; Properties.RaiseCustomItemDisplayText(this, e); return e.DisplayText; }
        public override string DisplayText => ItemText(editValue);
        public event EventHandler Popup;
        public event CloseUpEventHandler CloseUp;
        public int SelectedIndex
        {
            get { int i = Properties.Items.IndexOf(EditValue); if (i < 0) i = Properties.Items.FindIndex(o => Convert.ToString(o) == Convert.ToString(EditValue) && EditValue != null); return i; }
            set
            {
                int old = SelectedIndex;
                EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value] : null;
                if (old != SelectedIndex) { SelectedIndexChanged?.Invoke(this, EventArgs.Empty); SelectedValueChanged?.Invoke(this, EventArgs.Empty); Properties.RaiseSelected(this); }
            }
        }
        public object SelectedItem { get => SelectedIndex >= 0 ? Properties.Items[SelectedIndex] : null; set => SelectedIndex = Properties.Items.IndexOf(value); }
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); }
    }

    public class CheckedComboBoxEdit : ButtonEdit
    {
        ToolStripDropDown drop;
        public CheckedComboBoxEdit() : base(new RepositoryItemCheckedComboBoxEdit()) { Properties.Items.Changed += (s, e) => ShowValue(); InnerTextBox.Click += (s, e) => ShowPopup(); }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemCheckedComboBoxEdit Properties => (RepositoryItemCheckedComboBoxEdit)props;
        protected override void OnButtonPressed(EditorButton b) => ShowPopup();
        public override string DisplayText
        {
            get
            {
                var checkedItems = Properties.Items.Where(i => i.CheckState == CheckState.Checked).ToList();
                return string.Join(Properties.SeparatorChar + " ", checkedItems.Select(i => i.ToString()));
            }
        }
        public override object EditValue
        {
            get => string.Join(Properties.SeparatorChar.ToString(), Properties.Items.Where(i => i.CheckState == CheckState.Checked).Select(i => Convert.ToString(i.Value)));
            set { SetEditValue(value); }
        }
        public void SetEditValue(object value)
        {
            var parts = Convert.ToString(value ?? "").Split(Properties.SeparatorChar).Select(s => s.Trim()).Where(s => s.Length > 0).ToList();
            foreach (var i in Properties.Items) i.CheckState = parts.Contains(Convert.ToString(i.Value)) ? CheckState.Checked : CheckState.Unchecked;
            Changed();
        }
        void Changed() { editValue = EditValue; ShowValue(); OnEditValueChanged(); }
        public void CheckAll() { foreach (var i in Properties.Items) i.CheckState = CheckState.Checked; Changed(); }
        public override void ShowPopup()
        {
            if (Properties.ReadOnly) return;
            var list = new CheckedListBox { CheckOnClick = true, Width = Math.Max(Width, 120), Height = Math.Min(300, 18 * Math.Max(1, Properties.Items.Count) + 6) };
            foreach (var i in Properties.Items) list.Items.Add(i, i.CheckState == CheckState.Checked);
            list.ItemCheck += (s, e) => BeginInvoke((Action)(() => { Properties.Items[e.Index].CheckState = e.NewValue; Changed(); }));
            drop = new ToolStripDropDown { Padding = Padding.Empty };
            drop.Items.Add(new ToolStripControlHost(list) { Padding = Padding.Empty, Margin = Padding.Empty, AutoSize = false, Size = list.Size });
            drop.Closed += (s, e) => CloseUp?.Invoke(this, new CloseUpEventArgs(EditValue));
            drop.Show(this, new Point(0, Height));
        }
        public override void ClosePopup() { drop?.Close(); }
        public event CloseUpEventHandler CloseUp;
    }

    public class CustomItemDisplayTextEventArgs : EventArgs { public object Value { get; set; } public string DisplayText { get; set; } public object Item { get; set; } }
    public delegate void CustomItemDisplayTextEventHandler(object sender, CustomItemDisplayTextEventArgs e);

    public class PopupContainerControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public PopupContainerEdit OwnerEdit { get; internal set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public class PopupContainerEdit : ButtonEdit
    {
        ToolStripDropDown drop;
        public PopupContainerEdit() : base(new RepositoryItemPopupContainerEdit()) { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemPopupContainerEdit Properties => (RepositoryItemPopupContainerEdit)props;
        public override string DisplayText { get { var e = new QueryDisplayTextEventArgs(editValue, Convert.ToString(editValue)); Properties.RaiseQueryDisplayText(this, e); QueryDisplayText?.Invoke(this, e); return e.DisplayText; } }
        public event QueryDisplayTextEventHandler QueryDisplayText;
        public event CloseUpEventHandler CloseUp;
        protected override void OnButtonPressed(EditorButton b) => ShowPopup();
        public override void ShowPopup()
        {
            var pc = Properties.PopupControl; if (pc == null) return;
            pc.OwnerEdit = this; pc.Parent?.Controls.Remove(pc); pc.Visible = true;
            drop = new ToolStripDropDown();
            drop.Items.Add(new ToolStripControlHost(pc) { AutoSize = false, Size = pc.Size });
            drop.Closed += (s, e) => { var q = new QueryResultValueEventArgs { Value = EditValue }; var c = new CloseUpEventArgs(q.Value); CloseUp?.Invoke(this, c); Properties.RaiseCloseUp(this, c); if (c.AcceptValue) EditValue = c.Value; };
            drop.Show(this, new Point(0, Height));
            Popup?.Invoke(this, EventArgs.Empty);
        }
        public override void ClosePopup() => drop?.Close();
        public event EventHandler Popup;
    }
    public class QueryResultValueEventArgs : EventArgs { public object Value { get; set; } }
    public delegate void QueryResultValueEventHandler(object sender, QueryResultValueEventArgs e);

    public class CheckEdit : BaseEdit
    {
        readonly CheckBox box = new CheckBox { Dock = DockStyle.Fill, AutoSize = false };
        bool syncing;
        public CheckEdit()
        {
            props = new RepositoryItemCheckEdit();
            Controls.Add(box);
            editValue = false;
            box.CheckedChanged += (s, e) => { if (syncing) return; EditValue = box.Checked; };
            box.Click += (s, e) => OnClick(e);
            props.Changed += (s, e) => { box.Text = Properties.Caption; box.Enabled = !Properties.ReadOnly; Properties.Appearance.ApplyTo(box); };
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)] public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)props;
        public bool Checked { get => Convert.ToBoolean(editValue ?? false); set => EditValue = value; }
        public CheckState CheckState { get => Checked ? CheckState.Checked : CheckState.Unchecked; set => Checked = value == CheckState.Checked; }
        public override string Text { get => Properties.Caption; set => Properties.Caption = value; }
        protected override void ShowValue() { syncing = true; box.Checked = Checked; syncing = false; }
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); CheckedChanged?.Invoke(this, EventArgs.Empty);  }
        public event EventHandler CheckedChanged;
        public void Toggle() => Checked = !Checked;
    }
}
