// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraVerticalGrid): a property grid on the WinForms PropertyGrid.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraVerticalGrid.Events;
using DevExpress.XtraVerticalGrid.Rows;

namespace DevExpress.XtraVerticalGrid.Rows
{
    public class RowProperties
    {
        internal RowProperties(PropertyDescriptor p) { Descriptor = p; FieldName = p?.Name; Caption = p?.DisplayName; AllowEdit = p == null || !p.IsReadOnly; }
        internal PropertyDescriptor Descriptor { get; }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public bool AllowEdit { get; set; }
        public bool ReadOnly { get => !AllowEdit; set => AllowEdit = !value; }
        public bool IsSourceReadOnly => Descriptor?.IsReadOnly ?? false;
        public object Value { get; internal set; }
    }
    public class BaseRow { internal BaseRow(RowProperties p) { Properties = p; } public RowProperties Properties { get; } public string Name { get; set; } public bool Visible { get; set; } = true; public object Tag { get; set; } }
    public class EditorRow : BaseRow { public EditorRow() : base(new RowProperties(null)) { } internal EditorRow(RowProperties p) : base(p) { } }
    public class PGridEditorRow : EditorRow { internal PGridEditorRow(RowProperties p) : base(p) { } }
    public class VGridRows : List<BaseRow>
    {
        internal Action Cleared;
        public new void Clear() { base.Clear(); Cleared?.Invoke(); }
    }
}

namespace DevExpress.XtraVerticalGrid.Events
{
    public class CustomPropertyDescriptorsEventArgs : EventArgs
    {
        public CustomPropertyDescriptorsEventArgs(object source, ITypeDescriptorContext context, Attribute[] attributes, PropertyDescriptorCollection props) { Source = source; Context = context; Attributes = attributes; Properties = props; }
        public object Source { get; }
        public ITypeDescriptorContext Context { get; }
        public Attribute[] Attributes { get; }
        public PropertyDescriptorCollection Properties { get; set; }
    }
    public delegate void CustomPropertyDescriptorsEventHandler(object sender, CustomPropertyDescriptorsEventArgs e);
    public class RowEventArgs : EventArgs { public RowEventArgs(BaseRow row) { Row = row; } public BaseRow Row { get; } public RowProperties Properties => Row.Properties; }
    public class CustomDrawRowHeaderCellEventArgs : RowEventArgs { public CustomDrawRowHeaderCellEventArgs(BaseRow row) : base(row) { Caption = row.Properties.Caption; } public string Caption { get; set; } public AppearanceObject Appearance { get; } = new AppearanceObject(); public bool Handled { get; set; } }
    public delegate void CustomDrawRowHeaderCellEventHandler(object sender, CustomDrawRowHeaderCellEventArgs e);
    public class CustomDrawRowValueCellEventArgs : RowEventArgs { public CustomDrawRowValueCellEventArgs(BaseRow row, object v) : base(row) { CellValue = v; CellText = Convert.ToString(v); } public object CellValue { get; } public string CellText { get; set; } public AppearanceObject Appearance { get; } = new AppearanceObject(); public bool Handled { get; set; } public int RecordIndex => 0; }
    public delegate void CustomDrawRowValueCellEventHandler(object sender, CustomDrawRowValueCellEventArgs e);
    public class GetCustomRowCellEditEventArgs : RowEventArgs { public GetCustomRowCellEditEventArgs(BaseRow row, RepositoryItem item) : base(row) { RepositoryItem = item; } public RepositoryItem RepositoryItem { get; set; } public int RecordIndex => 0; }
    public delegate void GetCustomRowCellEditEventHandler(object sender, GetCustomRowCellEditEventArgs e);
    public class InvalidValueExceptionEventArgs : EventArgs { public InvalidValueExceptionEventArgs(string text, object value) { ErrorText = text; Value = value; } public string ErrorText { get; set; } public object Value { get; } public ExceptionMode ExceptionMode { get; set; } = ExceptionMode.DisplayError; }
    public delegate void InvalidValueExceptionEventHandler(object sender, InvalidValueExceptionEventArgs e);
    public enum ExceptionMode { DisplayError, ThrowException, NoAction, Ignore }
    public class CellValueChangedEventArgs : RowEventArgs { public CellValueChangedEventArgs(BaseRow row, object v) : base(row) { Value = v; } public object Value { get; } public int RecordIndex => 0; }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
}


namespace DevExpress.XtraVerticalGrid
{
    public enum PropertySort { NoSort, Alphabetical, Categorized }
    public class PGridOptionsBehavior { public PropertySort PropertySort { get; set; } = PropertySort.Categorized; public bool ResizeHeaderPanel { get; set; } = true; public bool ResizeRowHeaders { get; set; } = true; public bool ResizeRowValues { get; set; } = true; public bool Editable { get; set; } = true; }
    public class VGridOptionsMenu { public bool EnableContextMenu { get; set; } = true; }

    // The WinForms PropertyGrid shows the selected objects; the descriptor events run as it asks for the properties.
    public class PropertyGridControl : PropertyGrid, ISupportInitialize
    {
        object[] selected = new object[0];
        public PropertyGridControl() { Rows.Cleared = () => base.SelectedObjects = new object[0]; ToolbarVisible = false; HelpVisible = false; }
        public VGridRows Rows { get; } = new VGridRows();
        public PGridOptionsBehavior OptionsBehavior { get; } = new PGridOptionsBehavior();
        public VGridOptionsMenu OptionsMenu { get; } = new VGridOptionsMenu();
        public new object SelectedObject { get => selected.Length == 1 ? selected[0] : null; set => SelectedObjects = value == null ? new object[0] : new[] { value }; }
        public new object[] SelectedObjects
        {
            get => selected;
            set
            {
                selected = value ?? new object[0];
                PropertySort = OptionsBehavior.PropertySort == XtraVerticalGrid.PropertySort.Categorized ? System.Windows.Forms.PropertySort.Categorized : OptionsBehavior.PropertySort == XtraVerticalGrid.PropertySort.Alphabetical ? System.Windows.Forms.PropertySort.Alphabetical : System.Windows.Forms.PropertySort.NoSort;
                base.SelectedObjects = selected.Where(o => o != null).Select(o => (object)new Wrapper(this, o)).ToArray();
            }
        }
        public void RefreshAllProperties() => SelectedObjects = selected;
        public bool PostEditor() { Refresh(); return true; }
        public void BeginInit() { }
        public void EndInit() { }
        public event CustomPropertyDescriptorsEventHandler CustomPropertyDescriptors;
        public event CustomDrawRowHeaderCellEventHandler CustomDrawRowHeaderCell;
        public event CustomDrawRowValueCellEventHandler CustomDrawRowValueCell;
        public event GetCustomRowCellEditEventHandler CustomRecordCellEdit;
        public event InvalidValueExceptionEventHandler InvalidValueException;
        public event Events.CellValueChangedEventHandler CellValueChanged;
        protected override void OnPropertyValueChanged(PropertyValueChangedEventArgs e)
        {
            base.OnPropertyValueChanged(e);
            var p = e.ChangedItem?.PropertyDescriptor;
            CellValueChanged?.Invoke(this, new Events.CellValueChangedEventArgs(new PGridEditorRow(new RowProperties(p)), e.ChangedItem?.Value));
        }

        PropertyDescriptorCollection Describe(object o, ITypeDescriptorContext ctx, Attribute[] attrs)
        {
            var props = TypeDescriptor.GetProperties(o, attrs);
            var a = new CustomPropertyDescriptorsEventArgs(o, ctx, attrs, props);
            CustomPropertyDescriptors?.Invoke(this, a);
            props = a.Properties ?? props;
            if (ctx == null) Rows.RemoveAll(r => true);
            var result = new List<PropertyDescriptor>();
            foreach (PropertyDescriptor p in props)
            {
                var row = new PGridEditorRow(new RowProperties(p));
                object v = null; try { v = p.GetValue(o); } catch (Exception) { }
                var item = p.Converter != null && p.Converter.GetStandardValuesSupported() ? (RepositoryItem)new RepositoryItemComboBox() : new RepositoryItemTextEdit();
                CustomRecordCellEdit?.Invoke(this, new GetCustomRowCellEditEventArgs(row, item));
                CustomDrawRowHeaderCell?.Invoke(this, new CustomDrawRowHeaderCellEventArgs(row));
                CustomDrawRowValueCell?.Invoke(this, new CustomDrawRowValueCellEventArgs(row, v));
                if (ctx == null) Rows.Add(row);
                result.Add(row.Properties.AllowEdit || p.IsReadOnly ? p : new ReadOnlyDescriptor(p));
            }
            return new PropertyDescriptorCollection(result.ToArray());
        }

        sealed class ReadOnlyDescriptor : PropertyDescriptor
        {
            readonly PropertyDescriptor inner;
            public ReadOnlyDescriptor(PropertyDescriptor p) : base(p) { inner = p; }
            public override Type ComponentType => inner.ComponentType;
            public override bool IsReadOnly => true;
            public override Type PropertyType => inner.PropertyType;
            public override bool CanResetValue(object c) => false;
            public override object GetValue(object c) => inner.GetValue(c);
            public override void ResetValue(object c) { }
            public override void SetValue(object c, object v) { }
            public override bool ShouldSerializeValue(object c) => inner.ShouldSerializeValue(c);
            public override TypeConverter Converter => inner.Converter;
        }

        sealed class Wrapper : CustomTypeDescriptor
        {
            readonly PropertyGridControl grid; readonly object obj;
            public Wrapper(PropertyGridControl g, object o) : base(TypeDescriptor.GetProvider(o).GetTypeDescriptor(o)) { grid = g; obj = o; }
            public override PropertyDescriptorCollection GetProperties() => GetProperties(null);
            public override PropertyDescriptorCollection GetProperties(Attribute[] attributes) => grid.Describe(obj, null, attributes);
            public override object GetPropertyOwner(PropertyDescriptor pd) => obj;
        }
    }
}
