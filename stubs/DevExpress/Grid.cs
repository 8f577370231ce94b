// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraGrid): a grid shown with a WinForms DataGridView in virtual mode.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }

    public class GridControl : UserControl, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;
        internal readonly DataGridView Dgv = new DataGridView
        {
            Dock = DockStyle.Fill, VirtualMode = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersWidth = 30, AutoGenerateColumns = false,
            BackgroundColor = SystemColors.Window, EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        };
        object dataSource; BaseView mainView; int init;
        public GridControl()
        {
            Controls.Add(Dgv);
            ViewCollection = new ViewCollection(this);
            Dgv.DataError += (s, e) => e.ThrowException = false;
        }
        public object DataSource { get => dataSource; set { dataSource = value; View?.OnDataSourceChanged();  } }
        public string DataMember { get; set; }
        public BaseView MainView { get => mainView; set { mainView = value; if (value != null) { value.GridControl = this; if (!ViewCollection.Contains(value)) ViewCollection.Add(value); } } }
        public BaseView DefaultView => mainView;
        public BaseView FocusedView { get => mainView; set { } }
        public ViewCollection ViewCollection { get; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public LookAndFeelHolder LookAndFeel { get; } = new LookAndFeelHolder();
        public object MenuManager { get; set; }
        internal ColumnView View => mainView as ColumnView;
        internal IList List => dataSource == null ? null : ListBindingHelper.GetList(dataSource, DataMember) as IList;
        public void RefreshDataSource() => View?.RefreshData();
        public void BeginUpdate() => init++;
        public void EndUpdate() { if (--init <= 0) { init = 0; View?.Sync(); } }
        public void BeginInit() => init++;
        public void EndInit() => EndUpdate();
        internal bool Updating => init > 0;
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); View?.Sync(); }
    }

    public class ViewCollection : List<BaseView>
    {
        readonly GridControl owner;
        internal ViewCollection(GridControl o) { owner = o; }
        public new void Add(BaseView v) { if (Contains(v)) return; base.Add(v); v.GridControl = owner; }
        public void AddRange(BaseView[] vs) { foreach (var v in vs) Add(v); }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowShowHide { get; set; } = true;
        public bool AllowSort { get; set; } = true;

        public bool AllowSize { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool ShowInCustomizationForm { get; set; } = true;

    }
    public class OptionsColumnFilter { public bool AllowFilter { get; set; } = true; public bool AllowAutoFilter { get; set; } = true; }

    public class GridColumn : Component
    {
        int visibleIndex = -1; string caption, fieldName; bool visible;
        public GridColumn() { AppearanceCell.Changed += (s, e) => Changed(); }
        public string Name { get; set; }
        public string FieldName { get => fieldName ?? ""; set { fieldName = value; Changed(); } }
        public string Caption { get => string.IsNullOrEmpty(caption) ? FieldName : caption; set { caption = value; Changed(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; if (value && visibleIndex < 0) visibleIndex = View?.Columns.Count(c => c.Visible && c != this) ?? 0; if (!value) visibleIndex = -1; Changed(); } }
        public int VisibleIndex { get => visibleIndex; set { visibleIndex = value; visible = value >= 0; Changed(); } }
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; } = 20;
        public int MaxWidth { get; set; }
        public object Tag { get; set; }
        public string ToolTip { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public RepositoryItem RealColumnEdit => ColumnEdit;
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public Data.UnboundColumnType UnboundType { get; set; }
        public ColumnSortMode SortMode { get; set; }
        public Data.ColumnSortOrder SortOrder { get; set; }
        public int SortIndex { get; set; } = -1;
        public int GroupIndex { get; set; } = -1;
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public ColumnView View { get; internal set; }
        public int ColumnHandle => View?.Columns.IndexOf(this) ?? -1;
        public int AbsoluteIndex { get => ColumnHandle; set { } }
        public Type ColumnType => View?.PropertyType(this) ?? typeof(object);
        public bool ReadOnly => OptionsColumn.ReadOnly || !OptionsColumn.AllowEdit;
        void Changed() => View?.ColumnsChanged();
        public override string ToString() => Caption;
    }

    public class GridColumnCollection : IEnumerable<GridColumn>
    {
        readonly List<GridColumn> list = new List<GridColumn>();
        readonly ColumnView view;
        internal GridColumnCollection(ColumnView v) { view = v; }
        public GridColumn Add(GridColumn c) { list.Add(c); c.View = view; view.ColumnsChanged(); return c; }
        public GridColumn Add() => Add(new GridColumn());
        public void AddRange(GridColumn[] cs) { foreach (var c in cs) { list.Add(c); c.View = view; } view.ColumnsChanged(); }
        public void Remove(GridColumn c) { list.Remove(c); view.ColumnsChanged(); }
        public void Clear() { list.Clear(); view.ColumnsChanged(); }
        public int Count => list.Count;
        public int IndexOf(GridColumn c) => list.IndexOf(c);
        public GridColumn this[int i] => list[i];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName) ?? ColumnByName(fieldName);
        public GridColumn ColumnByFieldName(string f) => list.FirstOrDefault(c => string.Equals(c.FieldName, f, StringComparison.Ordinal));
        public GridColumn ColumnByName(string n) => list.FirstOrDefault(c => c.Name == n);
        public IEnumerator<GridColumn> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class GridCell
    {
        public GridCell(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
    }
    public class FocusedRowChangedEventArgs : EventArgs { public FocusedRowChangedEventArgs(int prev, int focused) { PrevFocusedRowHandle = prev; FocusedRowHandle = focused; } public int PrevFocusedRowHandle { get; } public int FocusedRowHandle { get; } }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);
    public class FocusedColumnChangedEventArgs : EventArgs { public FocusedColumnChangedEventArgs(GridColumn prev, GridColumn focused) { PrevFocusedColumn = prev; FocusedColumn = focused; } public GridColumn PrevFocusedColumn { get; } public GridColumn FocusedColumn { get; } }
    public delegate void FocusedColumnChangedEventHandler(object sender, FocusedColumnChangedEventArgs e);
    public class CellValueChangedEventArgs : EventArgs { public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; } public int RowHandle { get; } public GridColumn Column { get; } public object Value { get; } }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
    public class CustomDrawEventArgs : EventArgs
    {
        public CustomDrawEventArgs(Graphics g, Rectangle bounds, AppearanceObject a) { Graphics = g; Bounds = bounds; Appearance = a; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public AppearanceObject Appearance { get; }
        public bool Handled { get; set; }
    }
    public class RowCellCustomDrawEventArgs : CustomDrawEventArgs
    {
        public RowCellCustomDrawEventArgs(Graphics g, Rectangle b, AppearanceObject a, int row, GridColumn col, object value, string text) : base(g, b, a) { RowHandle = row; Column = col; CellValue = value; DisplayText = text; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; }
        public string DisplayText { get; set; }
    }
    public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);
    public class RowObjectCustomDrawEventArgs : CustomDrawEventArgs { public RowObjectCustomDrawEventArgs(Graphics g, Rectangle b, AppearanceObject a, int row) : base(g, b, a) { RowHandle = row; } public int RowHandle { get; } }
    public delegate void RowObjectCustomDrawEventHandler(object sender, RowObjectCustomDrawEventArgs e);
    public class CustomColumnDisplayTextEventArgs : EventArgs { public GridColumn Column { get; internal set; } public object Value { get; internal set; } public string DisplayText { get; set; } public int ListSourceRowIndex { get; internal set; } public bool IsForGroupRow => false; }
    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);
    public class BaseContainerValidateEditorEventArgs : EventArgs { public object Value { get; set; } public bool Valid { get; set; } = true; public string ErrorText { get; set; } }
    public delegate void BaseContainerValidateEditorEventHandler(object sender, BaseContainerValidateEditorEventArgs e);

    public class ColumnViewOptionsBehavior { public bool Editable { get; set; } = true; public bool ReadOnly { get; set; } public EditorShowMode EditorShowMode { get; set; } public bool AutoPopulateColumns { get; set; } = true; }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused, DoubleClick }

    public abstract class BaseView : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() => RefreshData();
        GridControl grid;
        public GridControl GridControl { get => grid; set { if (grid == value) return; grid = value; OnGridChanged(); } }
        public string Name { get; set; }
        public string ViewCaption { get; set; }
        public object Tag { get; set; }
        public bool IsFocusedView => true;
        protected virtual void OnGridChanged() { }
        public virtual void RefreshData() { }
        public void BeginUpdate() { }
        public void EndUpdate() => RefreshData();
        public virtual bool PostEditor() => true;
        public virtual void CloseEditor() { }
        public virtual void ShowEditor() { }
        public void Focus() => grid?.Focus();
        public void Invalidate() => grid?.Dgv.Invalidate();
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        public event KeyEventHandler KeyUp;
        public event KeyPressEventHandler KeyPress;
        public event EventHandler LostFocus;
        internal void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
        internal void RaiseMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);
        internal void RaiseMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
        internal void RaiseClick() => Click?.Invoke(this, EventArgs.Empty);
        internal void RaiseDoubleClick() => DoubleClick?.Invoke(this, EventArgs.Empty);
        internal void RaiseKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);
        internal void RaiseKeyUp(KeyEventArgs e) => KeyUp?.Invoke(this, e);
        internal void RaiseKeyPress(KeyPressEventArgs e) => KeyPress?.Invoke(this, e);
        internal void RaiseLostFocus() => LostFocus?.Invoke(this, EventArgs.Empty);
    }

    public abstract class ColumnView : BaseView
    {
        int focusedRow = GridControl.InvalidRowHandle; GridColumn focusedColumn; bool syncing;
        readonly Dictionary<(object, GridColumn), object> unbound = new Dictionary<(object, GridColumn), object>();
        protected ColumnView() { Columns = new GridColumnCollection(this); }
        public GridColumnCollection Columns { get; }
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        internal DataGridView Dgv => GridControl?.Dgv;
        internal IList List => GridControl?.List;
        internal List<GridColumn> Shown = new List<GridColumn>();
        public virtual int RowCount => List?.Count ?? 0;
        public int DataRowCount => RowCount;
        public bool IsValidRowHandle(int h) => h >= 0 && h < RowCount;
        public object GetRow(int h) => IsValidRowHandle(h) ? List[h] : null;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        internal PropertyDescriptor Prop(GridColumn c) => string.IsNullOrEmpty(c.FieldName) || List == null ? null : ListBindingHelper.GetListItemProperties(List).Find(c.FieldName, true);
        internal Type PropertyType(GridColumn c) => Prop(c)?.PropertyType;
        public object GetRowCellValue(int h, GridColumn c)
        {
            if (c == null || !IsValidRowHandle(h)) return null;
            var row = List[h]; var p = Prop(c);
            if (p != null) return p.GetValue(row);
            if (c.UnboundType != Data.UnboundColumnType.Bound || p == null) { unbound.TryGetValue((row, c), out var v); return v; }
            return null;
        }
        public object GetRowCellValue(int h, string fieldName) => GetRowCellValue(h, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName, View = this });
        public string GetRowCellDisplayText(int h, GridColumn c) => DisplayText(h, c, GetRowCellValue(h, c));
        public string GetRowCellDisplayText(int h, string fieldName) => GetRowCellDisplayText(h, Columns.ColumnByFieldName(fieldName));
        public object FocusedValue => GetRowCellValue(FocusedRowHandle, FocusedColumn);
        public void SetRowCellValue(int h, GridColumn c, object value)
        {
            if (c == null || !IsValidRowHandle(h)) return;
            var row = List[h]; var p = Prop(c);
            if (p != null)
            {
                if (p.IsReadOnly) return;
                object v = value;
                try { if (v != null && v != DBNull.Value && !p.PropertyType.IsInstanceOfType(v)) v = Convert.ChangeType(v, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType); } catch (Exception) { return; }
                p.SetValue(row, v);
            }
            else unbound[(row, c)] = value;
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(h, c, value));
            Dgv?.InvalidateRow(h);
        }
        public void SetRowCellValue(int h, string fieldName, object value) => SetRowCellValue(h, Columns.ColumnByFieldName(fieldName), value);
        internal string DisplayText(int h, GridColumn c, object v)
        {
            string text = v is IFormattable f && !string.IsNullOrEmpty(c?.DisplayFormat.FormatString) ? f.ToString(c.DisplayFormat.FormatString.Replace("{0:", "").TrimEnd('}'), null) : Convert.ToString(v);
            if (CustomColumnDisplayText != null) { var e = new CustomColumnDisplayTextEventArgs { Column = c, Value = v, DisplayText = text, ListSourceRowIndex = h }; CustomColumnDisplayText(this, e); text = e.DisplayText; }
            return text;
        }
        public int FocusedRowHandle
        {
            get => focusedRow;
            set
            {
                if (RowCount == 0) value = GridControl.InvalidRowHandle;
                else if (value != GridControl.InvalidRowHandle) value = Math.Max(0, Math.Min(RowCount - 1, value));
                if (value == focusedRow) return;
                int prev = focusedRow; focusedRow = value;
                if (Dgv != null && IsValidRowHandle(value) && Dgv.RowCount > value && !syncing)
                {
                    syncing = true;
                    try { var col = Dgv.CurrentCell?.ColumnIndex ?? FirstColumnIndex(); if (col >= 0) Dgv.CurrentCell = Dgv[col, value]; if (!Dgv.MultiSelect) { Dgv.ClearSelection(); Dgv.Rows[value].Selected = true; } } catch (Exception) { } finally { syncing = false; }
                }
                FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, value));
            }
        }
        int FirstColumnIndex() { foreach (DataGridViewColumn c in Dgv.Columns) if (c.Visible) return c.Index; return -1; }
        public GridColumn FocusedColumn
        {
            get => focusedColumn ?? Shown.FirstOrDefault();
            set
            {
                if (focusedColumn == value) return; var prev = focusedColumn; focusedColumn = value;
                int i = Shown.IndexOf(value);
                if (Dgv != null && i >= 0 && IsValidRowHandle(focusedRow) && !syncing) { syncing = true; try { Dgv.CurrentCell = Dgv[i, focusedRow]; } catch (Exception) { } finally { syncing = false; } }
                FocusedColumnChanged?.Invoke(this, new FocusedColumnChangedEventArgs(prev, value));
            }
        }
        public object DataSource => GridControl?.DataSource;
        public void RefreshRow(int h) { if (Dgv != null && h >= 0 && h < Dgv.RowCount) Dgv.InvalidateRow(h); }
        public void DeleteRow(int h)
        {
            if (!IsValidRowHandle(h) || List.IsReadOnly || List.IsFixedSize) return;
            if (List[h] is System.Data.DataRowView drv) drv.Delete(); else List.RemoveAt(h);
            RefreshData();
        }
        public virtual int[] GetSelectedRows()
        {
            if (Dgv == null || !Dgv.MultiSelect) return IsValidRowHandle(focusedRow) ? new[] { focusedRow } : new int[0];
            var rows = Dgv.SelectedCells.Cast<DataGridViewCell>().Select(c => c.RowIndex).Concat(Dgv.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index)).Distinct().OrderBy(x => x).ToArray();
            return rows;
        }
        public int SelectedRowsCount => GetSelectedRows().Length;
        public void ClearSelection() => Dgv?.ClearSelection();
        public void SelectAll() => Dgv?.SelectAll();
        public override void RefreshData() => Sync();
        internal void OnDataSourceChanged() { unbound.Clear(); focusedRow = GridControl.InvalidRowHandle; Sync(); if (RowCount > 0) FocusedRowHandle = 0; }
        internal void ColumnsChanged() => Sync();
        protected override void OnGridChanged() { Hook(); Sync(); }

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event FocusedColumnChangedEventHandler FocusedColumnChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor;
        public event EventHandler SelectionChanged;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        protected virtual void AfterSync() { }
        protected virtual bool SingleSelect => true;
        protected virtual bool ShowIndicator => true;
        protected virtual bool ShowHeaders => true;
        protected virtual bool CellSelect => false;
        protected virtual int IndicatorWidthValue => 30;

        bool hooked;
        void Hook()
        {
            var d = Dgv; if (d == null || hooked) return; hooked = true;
            d.CellValueNeeded += (s, e) => { if (e.ColumnIndex < Shown.Count) { var c = Shown[e.ColumnIndex]; var v = GetRowCellValue(e.RowIndex, c); e.Value = d.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn ? (object)Convert.ToBoolean(v ?? false) : DisplayValue(e.RowIndex, c, v); } };
            d.CellValuePushed += (s, e) =>
            {
                if (e.ColumnIndex >= Shown.Count) return; var c = Shown[e.ColumnIndex];
                var old = GetRowCellValue(e.RowIndex, c);
                if (Equals(old, e.Value) || (!(old is bool) && Convert.ToString(old) == Convert.ToString(e.Value))) return;
                
                var ve = new BaseContainerValidateEditorEventArgs { Value = e.Value }; 
                if (!ve.Valid) return;
                SetRowCellValue(e.RowIndex, c, ve.Value);
            };
            d.CurrentCellDirtyStateChanged += (s, e) => { if (d.IsCurrentCellDirty && d.CurrentCell is DataGridViewCheckBoxCell) d.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            d.CellBeginEdit += (s, e) =>
            {
                var c = e.ColumnIndex < Shown.Count ? Shown[e.ColumnIndex] : null;
                if (!OptionsBehavior.Editable || OptionsBehavior.ReadOnly || c == null || c.ReadOnly || c.ColumnEdit is RepositoryItemButtonEdit && !(c.ColumnEdit is RepositoryItemComboBox)) { e.Cancel = true; return; }
                var ce = new CancelEventArgs(); ShowingEditor?.Invoke(this, ce); e.Cancel = ce.Cancel;
                if (!e.Cancel) ShownEditor?.Invoke(this, EventArgs.Empty);
            };
            d.CellEndEdit += (s, e) => 
            d.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && !d.IsCurrentCellInEditMode) d.BeginEdit(true); };
            d.CurrentCellChanged += (s, e) =>
            {
                if (syncing || d.CurrentCell == null) return;
                syncing = true;
                try { FocusedRowHandle = d.CurrentCell.RowIndex; if (d.CurrentCell.ColumnIndex < Shown.Count) FocusedColumn = Shown[d.CurrentCell.ColumnIndex]; } finally { syncing = false; }
            };
            d.SelectionChanged += (s, e) => SelectionChanged?.Invoke(this, EventArgs.Empty);
            d.CellFormatting += (s, e) =>
            {
                if (e.RowIndex < 0 || e.ColumnIndex >= Shown.Count) return;
                var c = Shown[e.ColumnIndex];
                var a = new AppearanceObject(); a.Assign(c.AppearanceCell);
                var args = new RowCellCustomDrawEventArgs(null, Rectangle.Empty, a, e.RowIndex, c, GetRowCellValue(e.RowIndex, c), Convert.ToString(e.Value));
                OnCellFormatting(args);
                if (!a.BackColor.IsEmpty) e.CellStyle.BackColor = a.BackColor;
                if (!a.ForeColor.IsEmpty) e.CellStyle.ForeColor = a.ForeColor;
                if (a.Font != null) e.CellStyle.Font = a.Font;
                if (!(d.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn) && args.DisplayText != Convert.ToString(e.Value)) { e.Value = args.DisplayText; e.FormattingApplied = true; }
            };
            d.RowPostPaint += (s, e) =>
            {
                if (!d.RowHeadersVisible) return;
                var r = new Rectangle(e.RowBounds.Left, e.RowBounds.Top, d.RowHeadersWidth, e.RowBounds.Height);
                var info = new IndicatorObjectInfoArgs { IsRowIndicator = true, Bounds = r };
                var a = new AppearanceObject();
                OnIndicator(new RowIndicatorCustomDrawEventArgs(e.Graphics, r, a, e.RowIndex, info));
                if (!string.IsNullOrEmpty(info.DisplayText))
                    TextRenderer.DrawText(e.Graphics, info.DisplayText, d.Font, r, SystemColors.ControlText, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter);
            };
            d.MouseDown += (s, e) => RaiseMouseDown(e);
            d.MouseUp += (s, e) => RaiseMouseUp(e);
            d.MouseMove += (s, e) => RaiseMouseMove(e);
            d.Click += (s, e) => RaiseClick();
            d.DoubleClick += (s, e) => RaiseDoubleClick();
            d.KeyDown += (s, e) => RaiseKeyDown(e);
            d.KeyUp += (s, e) => RaiseKeyUp(e);
            d.KeyPress += (s, e) => RaiseKeyPress(e);
            d.LostFocus += (s, e) => RaiseLostFocus();
            d.CellMouseClick += (s, e) =>
            {
                if (e.RowIndex < 0) return;
                var c = e.ColumnIndex >= 0 && e.ColumnIndex < Shown.Count ? Shown[e.ColumnIndex] : null;
                OnRowClick(e, c);
                if (c?.ColumnEdit is RepositoryItemButtonEdit be && !(be is RepositoryItemComboBox) && e.Button == MouseButtons.Left && OptionsBehavior.Editable && !c.ReadOnly) PressCellButton(be, e.RowIndex, c, d.PointToScreen(d.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false).Location));
            };
        }
        void PressCellButton(RepositoryItemButtonEdit be, int row, GridColumn c, Point screen)
        {
            var buttons = be.Buttons.Where(b => b.Visible && b.Enabled).ToList();
            if (buttons.Count == 0) return;
            var editor = (ButtonEdit)be.CreateEditor(); editor.EditValue = GetRowCellValue(row, c);
            editor.EditValueChanged += (s, e) => SetRowCellValue(row, c, editor.EditValue);
            if (buttons.Count == 1) { editor.PressButton(buttons[0]); return; }
            var m = new ContextMenuStrip();
            foreach (var b in buttons) { var bb = b; m.Items.Add(b.Display, null, (s, e) => editor.PressButton(bb)); }
            m.Show(screen);
        }
        protected virtual void OnCellFormatting(RowCellCustomDrawEventArgs e) { }
        protected virtual void OnIndicator(RowIndicatorCustomDrawEventArgs e) { }
        protected virtual void OnRowClick(DataGridViewCellMouseEventArgs e, GridColumn c) { }
        protected virtual IEnumerable<GridColumn> ColumnsInOrder() => Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex);
        string DisplayValue(int h, GridColumn c, object v) => DisplayText(h, c, v);

        internal void Sync()
        {
            var grid = GridControl; var d = Dgv;
            if (d == null || grid.MainView != this || grid.Updating) return;
            Hook();
            if (OptionsBehavior.AutoPopulateColumns && Columns.Count == 0 && List != null)
                foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(List)) { var gc = new GridColumn { FieldName = p.Name, Caption = p.DisplayName }; Columns.AddRange(new[] { gc }); gc.VisibleIndex = Columns.Count - 1; }
            syncing = true;
            try
            {
                var order = ColumnsInOrder().ToList();
                if (!order.SequenceEqual(Shown) || d.Columns.Count != order.Count)
                {
                    d.RowCount = 0; d.Columns.Clear(); Shown = order;
                    foreach (var c in order)
                    {
                        var t = PropertyType(c);
                        DataGridViewColumn col;
                        if (c.ColumnEdit is RepositoryItemCheckEdit || (c.ColumnEdit == null && (t == typeof(bool) || t == typeof(bool?)))) col = new DataGridViewCheckBoxColumn();
                        else col = new DataGridViewTextBoxColumn();
                        col.HeaderText = c.Caption; col.Name = c.Name ?? c.FieldName; col.Width = Math.Max(c.MinWidth, c.Width);
                        col.SortMode = DataGridViewColumnSortMode.NotSortable;
                        col.ReadOnly = c.ReadOnly || !OptionsBehavior.Editable || OptionsBehavior.ReadOnly;
                        d.Columns.Add(col);
                    }
                }
                else for (int i = 0; i < order.Count; i++) d.Columns[i].HeaderText = order[i].Caption;
                d.RowHeadersVisible = ShowIndicator; d.RowHeadersWidth = Math.Max(4, IndicatorWidthValue);
                d.ColumnHeadersVisible = ShowHeaders;
                d.MultiSelect = !SingleSelect;
                d.SelectionMode = CellSelect ? DataGridViewSelectionMode.CellSelect : DataGridViewSelectionMode.FullRowSelect;
                d.ReadOnly = !OptionsBehavior.Editable || OptionsBehavior.ReadOnly;
                int n = RowCount;
                if (d.RowCount != n) { d.RowCount = 0; d.RowCount = n; }
                if (focusedRow >= n) focusedRow = n - 1;
                if (n == 0) focusedRow = GridControl.InvalidRowHandle;
                if (IsValidRowHandle(focusedRow) && d.Columns.Count > 0) { try { d.CurrentCell = d[Math.Max(0, Shown.IndexOf(FocusedColumn)), focusedRow]; } catch (Exception) { } }
                d.Invalidate();
                AfterSync();
            }
            finally { syncing = false; }
        }
        internal void ResetFocusAfterSync() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public class GridOptionsView
    {
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ColumnAutoWidth { get; set; } = true;
        public bool RowAutoHeight { get; set; }
        public bool ShowPreview { get; set; }
        public DefaultBoolean ShowHorzLines { get; set; }
        public DefaultBoolean ShowVertLines { get; set; }
        public bool EnableAppearanceEvenRow { get; set; }
    }
    public class GridOptionsSelection { public bool MultiSelect { get; set; } public GridMultiSelectMode MultiSelectMode { get; set; } public bool EnableAppearanceFocusedCell { get; set; } = true; public bool EnableAppearanceFocusedRow { get; set; } = true; }
    public class GridOptionsCustomization { public bool AllowColumnMoving { get; set; } = true; public bool AllowFilter { get; set; } = true; public bool AllowGroup { get; set; } = true; public bool AllowSort { get; set; } = true; public bool AllowColumnResizing { get; set; } = true; }
    public class GridOptionsMenu { public bool EnableColumnMenu { get; set; } = true; public bool EnableFooterMenu { get; set; } = true; public bool EnableGroupPanelMenu { get; set; } = true; public DefaultBoolean ShowAddNewSummaryItem { get; set; } public bool ShowAutoFilterRowItem { get; set; } = true; public bool ShowDateTimeGroupIntervalItems { get; set; } = true; public bool ShowGroupSortSummaryItems { get; set; } = true; public DefaultBoolean ShowSplitItem { get; set; } }
    public class GridOptionsFilter { public bool AllowFilterEditor { get; set; } = true; public bool AllowColumnMRUFilterList { get; set; } = true; }
    public class GridOptionsEditForm { public DefaultBoolean ShowUpdateCancelPanel { get; set; } }
    public class GridViewAppearances
    {
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject GroupPanel { get; } = new AppearanceObject();
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
    }

    public class IndicatorObjectInfoArgs { public string DisplayText { get; set; } public bool IsRowIndicator { get; internal set; } public int ImageIndex { get; set; } = -1; public Rectangle Bounds { get; internal set; } }
    public class RowIndicatorCustomDrawEventArgs : Base.RowObjectCustomDrawEventArgs
    {
        public RowIndicatorCustomDrawEventArgs(Graphics g, Rectangle b, AppearanceObject a, int row, IndicatorObjectInfoArgs info) : base(g, b, a, row) { Info = info; }
        public IndicatorObjectInfoArgs Info { get; }
    }
    public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);
    public class RowClickEventArgs : MouseEventArgs
    {
        public RowClickEventArgs(MouseEventArgs e, int rowHandle, GridHitInfo hit) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { RowHandle = rowHandle; HitInfo = hit; }
        public int RowHandle { get; }
        public GridHitInfo HitInfo { get; }
        public bool Handled { get; set; }
    }
    public delegate void RowClickEventHandler(object sender, RowClickEventArgs e);
    public class RowCellClickEventArgs : RowClickEventArgs { public RowCellClickEventArgs(MouseEventArgs e, int h, GridHitInfo hit, Columns.GridColumn c, object v) : base(e, h, hit) { Column = c; CellValue = v; } public Columns.GridColumn Column { get; } public object CellValue { get; } }
    public delegate void RowCellClickEventHandler(object sender, RowCellClickEventArgs e);
    public class RowCellStyleEventArgs : EventArgs { public RowCellStyleEventArgs(int h, Columns.GridColumn c, AppearanceObject a) { RowHandle = h; Column = c; Appearance = a; } public int RowHandle { get; } public Columns.GridColumn Column { get; } public AppearanceObject Appearance { get; } }
    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);
    public class PopupMenuShowingEventArgs : EventArgs { public Utils.Menu.DXPopupMenu Menu { get; set; } public GridHitInfo HitInfo { get; internal set; } public bool Allow { get; set; } = true; }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public class GridView : ColumnView
    {
        public GridView() { }
        public GridView(GridControl grid) { grid.MainView = this; }
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsEditForm OptionsEditForm { get; } = new GridOptionsEditForm();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public int IndicatorWidth { get; set; } = -1;
        public int RowHeight { get; set; } = -1;

        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
        public event RowClickEventHandler RowClick;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        protected override bool SingleSelect => !OptionsSelection.MultiSelect;
        protected override bool ShowIndicator => OptionsView.ShowIndicator;
        protected override bool ShowHeaders => OptionsView.ShowColumnHeaders;
        protected override bool CellSelect => OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == GridMultiSelectMode.CellSelect;
        protected override int IndicatorWidthValue => IndicatorWidth > 0 ? IndicatorWidth : 30;
        protected override void AfterSync() { if (RowHeight > 0) Dgv.RowTemplate.Height = RowHeight; Dgv.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None; }
        protected override void OnCellFormatting(Base.RowCellCustomDrawEventArgs e)
        {
            
            CustomDrawCell?.Invoke(this, e);
        }
        protected override void OnIndicator(RowIndicatorCustomDrawEventArgs e) => CustomDrawRowIndicator?.Invoke(this, e);
        protected override void OnRowClick(DataGridViewCellMouseEventArgs e, Columns.GridColumn c)
        {
            var cell = Dgv.GetCellDisplayRectangle(Math.Max(0, e.ColumnIndex), e.RowIndex, false);
            var me = new MouseEventArgs(e.Button, e.Clicks, cell.X + e.X, cell.Y + e.Y, 0);
            var hit = CalcHitInfo(me.Location);
            RowClick?.Invoke(this, new RowClickEventArgs(me, e.RowIndex, hit));
            if (c != null) 
            if (e.Button == MouseButtons.Right && PopupMenuShowing != null) PopupMenuShowing(this, new PopupMenuShowingEventArgs { HitInfo = hit, Menu = new Utils.Menu.DXPopupMenu() });
        }
        public GridCell[] GetSelectedCells()
        {
            if (Dgv == null || !Dgv.MultiSelect) return IsValidRowHandle(FocusedRowHandle) && FocusedColumn != null ? new[] { new GridCell(FocusedRowHandle, FocusedColumn) } : new GridCell[0];
            var cells = Dgv.SelectedCells.Cast<DataGridViewCell>().Where(c => c.ColumnIndex < Shown.Count).OrderBy(c => c.RowIndex).ThenBy(c => c.ColumnIndex);
            return cells.Select(c => new GridCell(c.RowIndex, Shown[c.ColumnIndex])).ToArray();
        }
        public GridHitInfo CalcHitInfo(Point p)
        {
            var hit = new GridHitInfo { HitPoint = p };
            if (Dgv == null) return hit;
            var t = Dgv.HitTest(p.X, p.Y);
            hit.RowHandle = t.RowIndex >= 0 ? t.RowIndex : GridControl.InvalidRowHandle;
            hit.Column = t.ColumnIndex >= 0 && t.ColumnIndex < Shown.Count ? Shown[t.ColumnIndex] : null;
            hit.HitTest = t.Type == DataGridViewHitTestType.Cell ? GridHitTest.RowCell : t.Type == DataGridViewHitTestType.ColumnHeader ? GridHitTest.Column : t.Type == DataGridViewHitTestType.RowHeader ? GridHitTest.RowIndicator : GridHitTest.EmptyRow;
            return hit;
        }
        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Row, RowCell, RowIndicator, Column, ColumnPanel, EmptyRow, GroupPanel, Footer }
    public class GridHitInfo
    {
        public int RowHandle { get; internal set; } = GridControl.InvalidRowHandle;
        public Columns.GridColumn Column { get; internal set; }
        public GridHitTest HitTest { get; internal set; }
        public Point HitPoint { get; internal set; }
        public bool InRow => HitTest == GridHitTest.Row || HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        public bool InColumn => HitTest == GridHitTest.Column;
        public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel;
        public bool InDataRow => InRow && RowHandle >= 0;
        public bool IsValid => true;
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class BandedGridColumn : Columns.GridColumn
    {
        public GridBand OwnerBand { get; internal set; }
        public int RowIndex { get; set; }
    }
    public class BandedGridColumnCollection : List<BandedGridColumn>
    {
        readonly GridBand band;
        internal BandedGridColumnCollection(GridBand b) { band = b; }
        public new void Add(BandedGridColumn c) { base.Add(c); c.OwnerBand = band; band.View?.ColumnsChangedInternal(); }
        public void AddRange(BandedGridColumn[] cs) { foreach (var c in cs) Add(c); }
    }
    public class GridBandCollection : List<GridBand>
    {
        readonly BandedGridView view; readonly GridBand parent;
        internal GridBandCollection(BandedGridView v, GridBand p) { view = v; parent = p; }
        public new void Add(GridBand b) { base.Add(b); b.View = view; b.ParentBand = parent; view?.ColumnsChangedInternal(); }
        public void AddRange(GridBand[] bs) { foreach (var b in bs) Add(b); }
        internal void SetView(BandedGridView v) { foreach (var b in this) { b.View = v; b.Children.SetView(v); } }
    }
    public class GridBand : Component
    {
        BandedGridView view;
        public GridBand() { Columns = new BandedGridColumnCollection(this); Children = new GridBandCollection(null, this); }
        public string Caption { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
        public int VisibleIndex { get; set; }
        public int Width { get; set; }
        public int MinWidth { get; set; }
        public int RowCount { get; set; } = 1;
        public object Tag { get; set; }
        public BandedGridColumnCollection Columns { get; }
        public GridBandCollection Children { get; }
        public GridBand ParentBand { get; internal set; }
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public BandedGridView View { get => view; internal set { view = value; } }
        internal IEnumerable<BandedGridColumn> AllColumns() => Columns.Concat(Children.SelectMany(c => c.AllColumns()));
    }

    // Columns are shown flat in band order; a band's caption heads its columns' captions.
    public class BandedGridView : GridView
    {
        public BandedGridView() { Bands = new GridBandCollection(this, null); }
        public GridBandCollection Bands { get; }
        internal void ColumnsChangedInternal() => ColumnsChanged();
        protected override IEnumerable<Columns.GridColumn> ColumnsInOrder()
        {
            var inBands = Bands.Where(b => b.Visible).SelectMany(b => b.AllColumns()).Where(c => c.Visible).ToList();
            var rest = Columns.Where(c => c.Visible && !(c is BandedGridColumn bc && bc.OwnerBand != null)).OrderBy(c => c.VisibleIndex);
            return inBands.Cast<Columns.GridColumn>().Concat(rest);
        }
    }
}
