// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraEditors.Repository): editor settings shared by editors and grid/tree cells.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public event EventHandler Changed;
        bool readOnly;
        public RepositoryItem() { Appearance.Changed += (s, e) => OnChanged(); }
        protected void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
        public string Name { get; set; }
        public bool ReadOnly { get => readOnly; set { readOnly = value; OnChanged(); } }
        public bool AutoHeight { get; set; } = true;
        public object Tag { get; set; }
        public StateAppearances Appearance { get; } = new StateAppearances();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public BorderStyles BorderStyle { get; set; }
        public LookAndFeelHolder LookAndFeel { get; } = new LookAndFeelHolder();
        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event BeforeShowMenuEventHandler BeforeShowMenu;
        public event KeyPressEventHandler KeyPress;
        public event KeyEventHandler KeyDown;
        public event KeyEventHandler KeyUp;
        internal void RaiseKeyPress(object s, KeyPressEventArgs e) => KeyPress?.Invoke(s, e);
        internal void RaiseKeyDown(object s, KeyEventArgs e) => KeyDown?.Invoke(s, e);
        internal void RaiseKeyUp(object s, KeyEventArgs e) => KeyUp?.Invoke(s, e);
        internal void RaiseEditValueChanged(object s) => EditValueChanged?.Invoke(s, EventArgs.Empty);
        internal void RaiseBeforeShowMenu(object s, BeforeShowMenuEventArgs e) => BeforeShowMenu?.Invoke(s, e);
        public void BeginInit() { }
        public void EndInit() { OnChanged(); }
        public virtual BaseEdit CreateEditor() => new TextEdit();
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        int maxLength; TextEditStyles style; bool hideSel = true; char pwd; bool sysPwd;
        public int MaxLength { get => maxLength; set { maxLength = value; OnChanged(); } }
        public TextEditStyles TextEditStyle { get => style; set { style = value; OnChanged(); } }
        public bool HideSelection { get => hideSel; set { hideSel = value; OnChanged(); } }
        public char PasswordChar { get => pwd; set { pwd = value; OnChanged(); } }
        public bool UseSystemPasswordChar { get => sysPwd; set { sysPwd = value; OnChanged(); } }
        public CharacterCasing CharacterCasing { get; set; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public ContextItemCollection ContextButtons { get; } = new ContextItemCollection();
        public ContextButtonOptions ContextButtonOptions { get; } = new ContextButtonOptions();
        public override BaseEdit CreateEditor() => new TextEdit();
    }
    public class FormatInfo { public string FormatString { get; set; } public FormatType FormatType { get; set; } }
    public enum FormatType { None, Numeric, DateTime, Custom }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public RepositoryItemButtonEdit() { Buttons.Add(new EditorButton(ButtonPredefines.Ellipsis)); Buttons.Changed += (s, e) => OnChanged(); }
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public BorderStyles ButtonsStyle { get; set; }
        public event ButtonPressedEventHandler ButtonClick;
        internal void RaiseButtonClick(object s, ButtonPressedEventArgs e) => ButtonClick?.Invoke(s, e);
        public override BaseEdit CreateEditor() { var b = new ButtonEdit(); CopyTo(b.Properties); return b; }
        internal void CopyTo(RepositoryItemButtonEdit t)
        {
            t.Buttons.Clear(); t.Buttons.AddRange(Buttons); t.TextEditStyle = TextEditStyle; t.ReadOnly = ReadOnly;
            t.ButtonClick += (s, e) => ButtonClick?.Invoke(s, e); 
        }
    }

    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        public RepositoryItemComboBox() { Buttons.Clear(); Buttons.Add(new EditorButton(ButtonPredefines.Combo)); Items.Changed += (s, e) => OnChanged(); }
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public bool AutoComplete { get; set; } = true;
        public int DropDownRows { get; set; } = 7;
        public bool Sorted { get; set; }
        public AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        internal void RaiseSelected(object s) { SelectedIndexChanged?.Invoke(s, EventArgs.Empty); SelectedValueChanged?.Invoke(s, EventArgs.Empty); }
        public event CloseUpEventHandler CloseUp;
        internal void RaiseCloseUp(object s, CloseUpEventArgs e) => CloseUp?.Invoke(s, e);
        public event CustomItemDisplayTextEventHandler CustomItemDisplayText;
        internal void RaiseCustomItemDisplayText(object s, CustomItemDisplayTextEventArgs e) => CustomItemDisplayText?.Invoke(s, e);
        public override BaseEdit CreateEditor() { var c = new ComboBoxEdit(); c.Properties.Items.AddRange(Items); c.Properties.TextEditStyle = TextEditStyle; return c; }
    }

    public class RepositoryItemCheckedComboBoxEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemCheckedComboBoxEdit() { Buttons.Clear(); Buttons.Add(new EditorButton(ButtonPredefines.Combo)); Items.Changed += (s, e) => OnChanged(); }
        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public char SeparatorChar { get; set; } = ',';
        public bool ShowButtons { get; set; } = true;
        public bool ShowPopupCloseButton { get; set; } = true;
        public int DropDownRows { get; set; } = 7;
        public bool IsSourceReadOnly { get; set; }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        string caption;
        public string Caption { get => caption; set { caption = value; OnChanged(); } }
        public event EventHandler CheckedChanged;
        internal void RaiseCheckedChanged(object s) => CheckedChanged?.Invoke(s, EventArgs.Empty);
        public override BaseEdit CreateEditor() => new CheckEdit();
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        public bool WordWrap { get; set; } = true;
        public ScrollBars ScrollBars { get; set; }
        public bool AcceptsReturn { get; set; } = true;
        public override BaseEdit CreateEditor() => new MemoEdit();
    }
    public class RepositoryItemImageEdit : RepositoryItemButtonEdit
    {
        public PictureSizeMode SizeMode { get; set; }
        public bool ShowMenu { get; set; } = true;
        public HorzAlignment PictureAlignment { get; set; }
    }
    public class RepositoryItemPictureEdit : RepositoryItem
    {
        public PictureSizeMode SizeMode { get; set; }
        public bool ShowMenu { get; set; } = true;
        public ContentAlignment PictureAlignment { get; set; }
        public ContextItemCollection ContextButtons { get; } = new ContextItemCollection();
        public ContextButtonOptions ContextButtonOptions { get; } = new ContextButtonOptions();
    }
    public class RepositoryItemPopupContainerEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemPopupContainerEdit() { Buttons.Clear(); Buttons.Add(new EditorButton(ButtonPredefines.Combo)); }
        public PopupContainerControl PopupControl { get; set; }
        public bool ShowPopupCloseButton { get; set; } = true;
        public override BaseEdit CreateEditor() { var p = new PopupContainerEdit(); p.Properties.PopupControl = PopupControl; p.Properties.QueryDisplayText += (s, e) => QueryDisplayText?.Invoke(s, e); return p; }
        public event QueryDisplayTextEventHandler QueryDisplayText;
        public event CloseUpEventHandler CloseUp;
        public event EventHandler Popup;
        internal void RaiseQueryDisplayText(object s, QueryDisplayTextEventArgs e) => QueryDisplayText?.Invoke(s, e);
        internal void RaiseCloseUp(object s, CloseUpEventArgs e) => CloseUp?.Invoke(s, e);
    }
    public class RepositoryItemColorPickEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemColorPickEdit() { Buttons.Clear(); Buttons.Add(new EditorButton(ButtonPredefines.Combo)); }
        public Color AutomaticColor { get; set; }
    }

    public class RepositoryItemCollection : List<RepositoryItem>
    {
        public new void Add(RepositoryItem i) { if (!Contains(i)) base.Add(i); }
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }
    }
}
