// Stands in for the DevExpress Windows Forms controls (DevExpress.XtraTreeList): a tree list shown with a WinForms TreeView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode : ICloneable
    {
        internal readonly TreeNode View = new TreeNode();
        internal Hashtable values = new Hashtable();
        internal object data;
        CheckState checkState;
        public TreeListNode(int id, TreeListNodes owner)
        {
            Id = id; Owner = owner;
            View.Tag = this;
            Nodes = new TreeListNodes(owner?.TreeList, this);
        }
        public int Id { get; internal set; }
        public TreeListNodes Owner { get; internal set; }
        public TreeListNodes Nodes { get; }
        public TreeList TreeList => Owner?.TreeList;
        public TreeListNode ParentNode => Owner?.ParentNode;
        public TreeListNode RootNode { get { var n = this; while (n.ParentNode != null) n = n.ParentNode; return n; } }
        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;
        public bool HasChildren => Nodes.Count > 0;
        public object Tag { get; set; }
        public int ImageIndex { get; set; } = -1;
        public int SelectImageIndex { get; set; } = -1;
        public int StateImageIndex { get; set; } = -1;
        public bool Visible { get; set; } = true;
        public int Index => Owner?.IndexOf(this) ?? -1;
        public TreeListNode PrevNode => Index > 0 ? Owner[Index - 1] : null;
        public TreeListNode NextNode => Owner != null && Index + 1 < Owner.Count ? Owner[Index + 1] : null;
        public TreeListNode FirstNode => Nodes.FirstNode;
        public TreeListNode LastNode => Nodes.LastNode;
        public bool Expanded { get => View.IsExpanded; set { if (value) View.Expand(); else View.Collapse(); } }
        public bool IsExpanded => View.IsExpanded;
        public void Expand() => View.Expand();
        public void Collapse() => View.Collapse();
        public void ExpandAll() => View.ExpandAll();
        public CheckState CheckState { get => checkState; set { if (checkState == value) return; checkState = value; TreeList?.SetViewChecked(this); TreeList?.RaiseNodeChanged(this, NodeChangeTypeEnum.CheckedState); } }
        public bool Checked { get => checkState == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
        public bool Selected { get => TreeList?.Selection.Contains(this) ?? false; set { if (TreeList == null) return; if (value) TreeList.Selection.Add(this); else TreeList.Selection.Remove(this); } }
        public bool Focused { get => TreeList?.FocusedNode == this; set { if (value && TreeList != null) TreeList.FocusedNode = this; } }
        public object GetValue(object column) => TreeList == null ? values[Key(column)] : TreeList.GetNodeValue(this, column);
        public void SetValue(object column, object value) { if (TreeList == null) values[Key(column)] = value; else TreeList.SetNodeValue(this, column, value); }
        public string GetDisplayText(object column) => Convert.ToString(GetValue(column));
        public object this[object column] { get => GetValue(column); set => SetValue(column, value); }
        internal static object Key(object column) => column is TreeListColumn c ? (object)(string.IsNullOrEmpty(c.FieldName) ? c.Name : c.FieldName) : column;
        public virtual object Clone() => MemberwiseClone();
        public void Remove() => Owner?.Remove(this);
        public bool IsVisible => View.IsVisible;
        public void BeginEdit() => View.BeginEdit();
        internal string Caption() => TreeList?.NodeText(this) ?? "";
    }

    public class TreeListNodes : IEnumerable<TreeListNode>
    {
        readonly List<TreeListNode> list = new List<TreeListNode>();
        public TreeListNodes(TreeList tree) : this(tree, null) { }
        internal TreeListNodes(TreeList tree, TreeListNode parent) { TreeList = tree; ParentNode = parent; }
        public TreeList TreeList { get; internal set; }
        public TreeListNode ParentNode { get; }
        internal TreeNodeCollection ViewNodes => ParentNode != null ? ParentNode.View.Nodes : TreeList?.BaseNodes;
        public int Count => list.Count;
        public TreeListNode this[int i] => list[i];
        public TreeListNode FirstNode => list.FirstOrDefault();
        public TreeListNode LastNode => list.LastOrDefault();
        public int IndexOf(TreeListNode n) => list.IndexOf(n);
        public bool Contains(TreeListNode n) => list.Contains(n);
        public TreeListNode Add(object nodeData) => TreeList.AppendNode(nodeData, ParentNode);
        public TreeListNode Add(params object[] nodeData) => TreeList.AppendNode(nodeData, ParentNode);
        internal void Attach(TreeListNode n, int index = -1)
        {
            n.Owner = this; SetTree(n, TreeList);
            if (index < 0 || index > list.Count) index = list.Count;
            list.Insert(index, n); ViewNodes?.Insert(index, n.View);
            n.View.Text = n.Caption();
            TreeList?.SetViewChecked(n);
        }
        static void SetTree(TreeListNode n, TreeList t) { n.Nodes.TreeList = t; foreach (var c in n.Nodes) SetTree(c, t); }
        public void Remove(TreeListNode n)
        {
            if (!list.Remove(n)) return;
            n.View.Remove();
            TreeList?.OnNodeRemoved(n);
        }
        public void RemoveAt(int i) => Remove(list[i]);
        public void Insert(int index, TreeListNode n) { n.Owner?.Remove(n); Attach(n, index); }
        public void Clear() { foreach (var n in list.ToList()) Remove(n); }
        public IEnumerator<TreeListNode> GetEnumerator() => list.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListOptionsColumn { public bool AllowEdit { get; set; } = true; public bool ReadOnly { get; set; } public bool AllowFocus { get; set; } = true; public bool AllowSort { get; set; } = true; public bool AllowMove { get; set; } = true; public bool AllowSize { get; set; } = true; public bool FixedWidth { get; set; } public bool AllowIncrementalSearch { get; set; } = true; public bool ShowInCustomizationForm { get; set; } = true; }
    public class TreeListOptionsColumnFilter { public bool AllowFilter { get; set; } = true; public bool AllowAutoFilter { get; set; } = true; }
    public class TreeListColumn : Component
    {
        int visibleIndex = -1; bool visible; string caption;
        public string Name { get; set; }
        public string FieldName { get; set; }
        public string Caption { get => string.IsNullOrEmpty(caption) ? FieldName : caption; set { caption = value; TreeList?.RefreshTexts(); } }
        public bool Visible { get => visible; set { visible = value; if (value && visibleIndex < 0) visibleIndex = TreeList?.Columns.Count(c => c.Visible && c != this) ?? 0; if (!value) visibleIndex = -1; TreeList?.RefreshTexts(); } }
        public int VisibleIndex { get => visibleIndex; set { visibleIndex = value; visible = value >= 0; TreeList?.RefreshTexts(); } }
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; } = 20;
        public object Tag { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public global::DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
        public TreeListOptionsColumnFilter OptionsFilter { get; } = new TreeListOptionsColumnFilter();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public FormatInfo Format { get; } = new FormatInfo();
        public global::DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
        public int SortIndex { get; set; } = -1;
        public TreeList TreeList { get; internal set; }
        public int AbsoluteIndex => TreeList?.Columns.IndexOf(this) ?? -1;
        public override string ToString() => Caption;
    }
    public class TreeListColumnCollection : IEnumerable<TreeListColumn>
    {
        readonly List<TreeListColumn> list = new List<TreeListColumn>();
        readonly TreeList tree;
        internal TreeListColumnCollection(TreeList t) { tree = t; }
        public TreeListColumn Add() { var c = new TreeListColumn(); Add(c); return c; }
        public void Add(TreeListColumn c) { list.Add(c); c.TreeList = tree; tree.RefreshTexts(); }
        public void AddRange(TreeListColumn[] cs) { foreach (var c in cs) Add(c); }
        public void Remove(TreeListColumn c) { list.Remove(c); tree.RefreshTexts(); }
        public void Clear() { list.Clear(); tree.RefreshTexts(); }
        public int Count => list.Count;
        public int IndexOf(TreeListColumn c) => list.IndexOf(c);
        public TreeListColumn this[int i] => list[i];
        public TreeListColumn this[string fieldName] => ColumnByFieldName(fieldName) ?? ColumnByName(fieldName);
        public TreeListColumn ColumnByFieldName(string f) => list.FirstOrDefault(c => c.FieldName == f);
        public TreeListColumn ColumnByName(string n) => list.FirstOrDefault(c => c.Name == n);
        public IEnumerator<TreeListColumn> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}

namespace DevExpress.XtraTreeList
{
    public enum TreeListEditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused, DoubleClick }
    public enum NodeChangeTypeEnum { Add, Remove, Expanded, Collapsed, CheckedState, Tag, ImageIndex, SelectImageIndex, StateImageIndex, HasChildren, User1, User2, User3 }
    public enum HitInfoType { None, Empty, Cell, Button, Column, ColumnEdge, RowIndicator, Row, StateImage, SelectImage, NodeCheckBox, VScrollBar, HScrollBar }

    public class NodeEventArgs : EventArgs { public NodeEventArgs(TreeListNode n) { Node = n; } public TreeListNode Node { get; } }
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);
    public class FocusedNodeChangedEventArgs : NodeEventArgs { public FocusedNodeChangedEventArgs(TreeListNode old, TreeListNode n) : base(n) { OldNode = old; } public TreeListNode OldNode { get; } }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);
    public class CheckNodeEventArgs : NodeEventArgs { public CheckNodeEventArgs(TreeListNode n, CheckState prev, CheckState state) : base(n) { PrevState = prev; State = state; } public CheckState PrevState { get; } public CheckState State { get; set; } public bool CanCheck { get; set; } = true; }
    public delegate void CheckNodeEventHandler(object sender, CheckNodeEventArgs e);
    public class NodeChangedEventArgs : NodeEventArgs { public NodeChangedEventArgs(TreeListNode n, NodeChangeTypeEnum t) : base(n) { ChangeType = t; } public NodeChangeTypeEnum ChangeType { get; } }
    public delegate void NodeChangedEventHandler(object sender, NodeChangedEventArgs e);
    public class CellValueChangedEventArgs : NodeEventArgs { public CellValueChangedEventArgs(TreeListNode n, TreeListColumn c, object v) : base(n) { Column = c; Value = v; } public TreeListColumn Column { get; } public object Value { get; } }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
    public class CustomDrawNodeCellEventArgs : EventArgs
    {
        public CustomDrawNodeCellEventArgs(TreeListNode n, TreeListColumn c, AppearanceObject a, string text) { Node = n; Column = c; Appearance = a; CellText = text; }
        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }
        public AppearanceObject Appearance { get; }
        public string CellText { get; set; }
        public object CellValue => Node.GetValue(Column);
        public bool Handled { get; set; }
        public bool Focused => Node.Focused;
        public Graphics Graphics { get; internal set; }
        public Rectangle Bounds { get; internal set; }
    }
    public delegate void CustomDrawNodeCellEventHandler(object sender, CustomDrawNodeCellEventArgs e);
    public class GetCustomNodeCellStyleEventArgs : EventArgs { public GetCustomNodeCellStyleEventArgs(TreeListNode n, TreeListColumn c, AppearanceObject a) { Node = n; Column = c; Appearance = a; } public TreeListNode Node { get; } public TreeListColumn Column { get; } public AppearanceObject Appearance { get; } }
    public delegate void GetCustomNodeCellStyleEventHandler(object sender, GetCustomNodeCellStyleEventArgs e);

    public class TreeListHitInfo
    {
        public TreeListNode Node { get; internal set; }
        public TreeListColumn Column { get; internal set; }
        public HitInfoType HitInfoType { get; internal set; }
        public Point MousePoint { get; internal set; }
        public bool InRow => Node != null;
        public bool InRowCell => Node != null && HitInfoType == HitInfoType.Cell;
    }

    public class TreeListOptionsView { public bool ShowCheckBoxes { get; set; } public bool ShowColumns { get; set; } = true; public bool ShowIndicator { get; set; } = true; public bool ShowHorzLines { get; set; } = true; public bool ShowVertLines { get; set; } = true; public bool ShowRoot { get; set; } = true; public DefaultBoolean ShowTreeLines { get; set; } public bool ShowButtons { get; set; } = true; public bool ExpandButtonCentered { get; set; } = true; public bool EnableAppearanceEvenRow { get; set; } public bool ShowPreview { get; set; } }
    public class TreeListOptionsBehavior { public bool Editable { get; set; } = true; public bool ReadOnly { get; set; } public TreeListEditorShowMode EditorShowMode { get; set; } public bool AllowRecursiveNodeChecking { get; set; } public bool AutoPopulateColumns { get; set; } = true; }
    public class TreeListOptionsSelection { public bool MultiSelect { get; set; } public bool SelectNodesOnRightClick { get; set; } public bool EnableAppearanceFocusedCell { get; set; } = true; public bool EnableAppearanceFocusedRow { get; set; } = true; }
    public class TreeListOptionsMenu { public bool EnableColumnMenu { get; set; } = true; public bool EnableFooterMenu { get; set; } = true; public bool ShowAutoFilterRowItem { get; set; } = true; }
    public class TreeListOptionsFilter { public bool AllowFilterEditor { get; set; } = true; public bool AllowColumnMRUFilterList { get; set; } = true; }
    public class TreeListOptionsCustomization { public bool AllowColumnMoving { get; set; } = true; public bool AllowSort { get; set; } = true; public bool AllowFilter { get; set; } = true; public bool AllowColumnResizing { get; set; } = true; }
    public class TreeListAppearanceCollection
    {
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject FocusedNode { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
    }
    public class TreeListMultiSelection : IEnumerable<TreeListNode>
    {
        readonly List<TreeListNode> list = new List<TreeListNode>();
        readonly TreeList tree;
        internal TreeListMultiSelection(TreeList t) { tree = t; }
        public int Count => list.Count;
        public TreeListNode this[int i] => list[i];
        public void Add(TreeListNode n) { if (n == null || list.Contains(n)) return; if (!tree.OptionsSelection.MultiSelect) list.Clear(); list.Add(n); n.View.BackColor = SystemColors.Highlight; n.View.ForeColor = SystemColors.HighlightText; tree.RaiseSelectionChanged(); }
        public void Remove(TreeListNode n) { if (list.Remove(n)) { n.View.BackColor = Color.Empty; n.View.ForeColor = Color.Empty; tree.RaiseSelectionChanged(); } }
        public void Clear() { foreach (var n in list.ToList()) Remove(n); }
        public void Set(TreeListNode n) { Clear(); Add(n); }
        public bool Contains(TreeListNode n) => list.Contains(n);
        public IEnumerator<TreeListNode> GetEnumerator() => list.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    // A tree list on a WinForms TreeView: each node shows its visible columns' texts; bound data builds the nodes by key and parent field.
    public class TreeList : TreeView, ISupportInitialize
    {
        public DevExpress.XtraEditors.LookAndFeelHolder LookAndFeel { get; } = new DevExpress.XtraEditors.LookAndFeelHolder();
        object dataSource; int nextId; int unbound; bool syncing, initializing;
        TreeListNode focused;
        public TreeList()
        {
            Nodes = new TreeListNodes(this);
            Columns = new TreeListColumnCollection(this);
            Selection = new TreeListMultiSelection(this);
            HideSelection = false;
        }
        internal TreeNodeCollection BaseNodes => base.Nodes;
        public new TreeListNodes Nodes { get; }
        public TreeListColumnCollection Columns { get; }
        public TreeListMultiSelection Selection { get; }
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsMenu OptionsMenu { get; } = new TreeListOptionsMenu();
        public TreeListOptionsFilter OptionsFilter { get; } = new TreeListOptionsFilter();
        public TreeListOptionsCustomization OptionsCustomization { get; } = new TreeListOptionsCustomization();
        public TreeListAppearanceCollection Appearance { get; } = new TreeListAppearanceCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public string KeyFieldName { get; set; } = "ID";
        public string ParentFieldName { get; set; } = "ParentID";
        public object RootValue { get; set; } = 0;
        public int IndicatorWidth { get; set; } = -1;
        public int RowHeight { get; set; } = -1;
        public object SelectImageList { get; set; }
        public object MenuManager { get; set; }
        public string DataMember { get; set; }
        public object DataSource { get => dataSource; set { dataSource = value; RefreshDataSource(); } }
        public int AllNodesCount { get { int n = 0; Walk(Nodes, x => n++); return n; } }
        public TreeListColumn FocusedColumn { get; set; }
        public object FocusedValue => focused?.GetValue(FocusedColumn ?? VisibleColumns().FirstOrDefault());

        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public event CheckNodeEventHandler BeforeCheckNode;
        public event NodeEventHandler AfterCheckNode;
        public event NodeChangedEventHandler NodeChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CustomDrawNodeCellEventHandler CustomDrawNodeCell;
        public event GetCustomNodeCellStyleEventHandler NodeCellStyle;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler SelectionChanged;
        internal void RaiseSelectionChanged() => SelectionChanged?.Invoke(this, EventArgs.Empty);
        internal void RaiseNodeChanged(TreeListNode n, NodeChangeTypeEnum t) { if (unbound == 0) NodeChanged?.Invoke(this, new NodeChangedEventArgs(n, t)); }

        protected virtual TreeListNode CreateNode(int nodeID, TreeListNodes owner, object tag) => new TreeListNode(nodeID, owner);
        internal IEnumerable<TreeListColumn> VisibleColumns() => Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex);
        internal string NodeText(TreeListNode n)
        {
            var parts = new List<string>();
            foreach (var c in VisibleColumns())
            {
                var a = new AppearanceObject(); a.Assign(c.AppearanceCell);
                var e = new CustomDrawNodeCellEventArgs(n, c, a, n.GetDisplayText(c));
                NodeCellStyle?.Invoke(this, new GetCustomNodeCellStyleEventArgs(n, c, a));
                CustomDrawNodeCell?.Invoke(this, e);
                if (!a.BackColor.IsEmpty) n.View.BackColor = a.BackColor;
                if (!a.ForeColor.IsEmpty) n.View.ForeColor = a.ForeColor;
                if (a.Font != null) n.View.NodeFont = a.Font;
                parts.Add(e.CellText);
            }
            return string.Join("  ", parts);
        }
        internal void RefreshTexts() { if (!initializing) Walk(Nodes, n => n.View.Text = n.Caption()); }
        static void Walk(TreeListNodes ns, Action<TreeListNode> a) { foreach (var n in ns) { a(n); Walk(n.Nodes, a); } }
        internal void SetViewChecked(TreeListNode n) { syncing = true; try { if (n.View.Checked != n.Checked) n.View.Checked = n.Checked; } finally { syncing = false; } }

        internal object GetNodeValue(TreeListNode n, object column)
        {
            if (column is int i) column = i >= 0 && i < Columns.Count ? Columns[i] : null;
            var col = column as TreeListColumn ?? Columns.ColumnByFieldName(Convert.ToString(column));
            var field = col?.FieldName ?? Convert.ToString(column);
            if (n.data != null && !string.IsNullOrEmpty(field)) { var p = Prop(n.data, field); if (p != null) return p.GetValue(n.data); }
            return n.values[col != null ? TreeListNode.Key(col) : column];
        }
        internal void SetNodeValue(TreeListNode n, object column, object value)
        {
            if (column is int i) column = i >= 0 && i < Columns.Count ? Columns[i] : null;
            var col = column as TreeListColumn ?? Columns.ColumnByFieldName(Convert.ToString(column));
            var field = col?.FieldName ?? Convert.ToString(column);
            PropertyDescriptor p = n.data != null && !string.IsNullOrEmpty(field) ? Prop(n.data, field) : null;
            if (p != null && !p.IsReadOnly) { try { p.SetValue(n.data, value == null || p.PropertyType.IsInstanceOfType(value) ? value : Convert.ChangeType(value, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType)); } catch (Exception) { return; } }
            else n.values[col != null ? TreeListNode.Key(col) : column] = value;
            n.View.Text = n.Caption();
            if (col != null && unbound == 0) CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(n, col, value));
        }
        static PropertyDescriptor Prop(object o, string field) => TypeDescriptor.GetProperties(o).Find(field, true);

        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode) => AppendNode(nodeData, parentNode, null);
        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode, object tag)
        {
            var owner = parentNode?.Nodes ?? Nodes;
            var n = CreateNode(nextId++, owner, tag);
            n.Tag = tag;
            if (nodeData is object[] arr) for (int i = 0; i < arr.Length && i < Columns.Count; i++) n.values[TreeListNode.Key(Columns[i])] = arr[i];
            else if (nodeData != null && !(nodeData is DBNull)) { if (Columns.Count > 0) n.values[TreeListNode.Key(Columns[0])] = nodeData; }
            owner.Attach(n);
            RaiseNodeChanged(n, NodeChangeTypeEnum.Add);
            return n;
        }
        public TreeListNode AppendNode(object nodeData, int parentNodeId) => AppendNode(nodeData, FindNodeByID(parentNodeId));
        public void ClearNodes() { Nodes.Clear(); Selection.Clear(); FocusedNode = null; }
        internal void OnNodeRemoved(TreeListNode n)
        {
            Selection.Remove(n);
            if (focused == n || IsUnder(focused, n)) FocusedNode = null;
            RaiseNodeChanged(n, NodeChangeTypeEnum.Remove);
        }
        static bool IsUnder(TreeListNode n, TreeListNode parent) { for (var p = n?.ParentNode; p != null; p = p.ParentNode) if (p == parent) return true; return false; }
        public TreeListNode FindNodeByID(int id) { TreeListNode r = null; Walk(Nodes, n => { if (r == null && n.Id == id) r = n; }); return r; }
        public object GetDataRecordByNode(TreeListNode n) => n?.data;
        public void CheckAll() { Walk(Nodes, n => n.Checked = true); }
        public void UncheckAll() { Walk(Nodes, n => n.Checked = false); }
        public void SetNodeCheckState(TreeListNode n, CheckState s, bool recursive) { n.CheckState = s; if (recursive) Walk(n.Nodes, c => c.CheckState = s); }
        public void SetNodeCheckState(TreeListNode n, CheckState s) => SetNodeCheckState(n, s, false);
        public void PopulateColumns()
        {
            var l = List(); if (l == null) return;
            foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(l))
                if (p.Name != KeyFieldName && p.Name != ParentFieldName && Columns.ColumnByFieldName(p.Name) == null) Columns.Add(new TreeListColumn { FieldName = p.Name, Caption = p.DisplayName, Visible = true });
        }
        IList List() => dataSource == null ? null : ListBindingHelper.GetList(dataSource, DataMember) as IList;
        public void RefreshDataSource()
        {
            var l = List();
            if (l == null) { if (dataSource == null) ClearNodes(); return; }
            if (Columns.Count == 0 && OptionsBehavior.AutoPopulateColumns) PopulateColumns();
            var keyOfFocus = focused?.data;
            BeginUpdate(); unbound++;
            try
            {
                Nodes.Clear(); Selection.Clear(); focused = null; nextId = 0;
                var props = ListBindingHelper.GetListItemProperties(l);
                var kp = props.Find(KeyFieldName ?? "", true); var pp = props.Find(ParentFieldName ?? "", true);
                var records = l.Cast<object>().ToList();
                var byKey = new Dictionary<string, TreeListNode>();
                var nodes = new List<(TreeListNode node, object rec)>();
                foreach (var r in records)
                {
                    var n = CreateNode(nextId++, Nodes, null); n.data = r; nodes.Add((n, r));
                    if (kp != null) byKey[Convert.ToString(kp.GetValue(r))] = n;
                }
                foreach (var (n, r) in nodes)
                {
                    TreeListNode parent = null;
                    if (kp != null && pp != null)
                    {
                        var pv = pp.GetValue(r);
                        if (!Equals(Convert.ToString(pv), Convert.ToString(RootValue))) byKey.TryGetValue(Convert.ToString(pv), out parent);
                        if (parent == n) parent = null;
                    }
                    (parent?.Nodes ?? Nodes).Attach(n);
                }
            }
            finally { unbound--; EndUpdate(); }
            var keep = keyOfFocus == null ? null : FindNode(n => n.data == keyOfFocus);
            FocusedNode = keep ?? Nodes.FirstNode;
        }
        TreeListNode FindNode(Func<TreeListNode, bool> f) { TreeListNode r = null; Walk(Nodes, n => { if (r == null && f(n)) r = n; }); return r; }
        public new void ExpandAll() => base.ExpandAll();
        public new void CollapseAll() => base.CollapseAll();
        public void PostEditor() { }
        public void CloseEditor() { }
        public void ShowEditor() { if (focused != null && LabelEdit) focused.View.BeginEdit(); }
        public void BeginInit() { initializing = true; }
        public void EndInit() { initializing = false; CheckBoxes = OptionsView.ShowCheckBoxes; ShowRootLines = OptionsView.ShowRoot; LabelEdit = CanEdit(FirstColumn()); RefreshTexts(); }
        protected override void OnHandleCreated(EventArgs e) { CheckBoxes = OptionsView.ShowCheckBoxes; ShowRootLines = OptionsView.ShowRoot; LabelEdit = CanEdit(FirstColumn()); base.OnHandleCreated(e); }
        TreeListColumn FirstColumn() => VisibleColumns().FirstOrDefault();
        bool CanEdit(TreeListColumn c) => c != null && OptionsBehavior.Editable && !OptionsBehavior.ReadOnly && c.OptionsColumn.AllowEdit && !c.OptionsColumn.ReadOnly && VisibleColumns().Count() == 1;

        public TreeListNode FocusedNode
        {
            get => focused;
            set
            {
                if (focused == value) return;
                var old = focused; focused = value;
                if (!syncing) { syncing = true; try { SelectedNode = value?.View; } finally { syncing = false; } }
                if (value != null) Selection.Set(value); else Selection.Clear();
                FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, value));
            }
        }
        protected override void OnAfterSelect(TreeViewEventArgs e) { base.OnAfterSelect(e); if (!syncing) { syncing = true; try { FocusedNode = e.Node?.Tag as TreeListNode; } finally { syncing = false; } } }
        protected override void OnBeforeCheck(TreeViewCancelEventArgs e)
        {
            base.OnBeforeCheck(e);
            if (syncing || e.Action == TreeViewAction.Unknown || !(e.Node.Tag is TreeListNode n)) return;
            var a = new CheckNodeEventArgs(n, n.CheckState, n.Checked ? CheckState.Unchecked : CheckState.Checked);
            BeforeCheckNode?.Invoke(this, a);
            if (!a.CanCheck) e.Cancel = true;
        }
        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (syncing || !(e.Node.Tag is TreeListNode n)) return;
            n.CheckState = e.Node.Checked ? CheckState.Checked : CheckState.Unchecked;
            if (OptionsBehavior.AllowRecursiveNodeChecking) Walk(n.Nodes, c => c.CheckState = n.CheckState);
            AfterCheckNode?.Invoke(this, new NodeEventArgs(n));
        }
        protected override void OnAfterExpand(TreeViewEventArgs e) { base.OnAfterExpand(e); if (e.Node.Tag is TreeListNode n) {  RaiseNodeChanged(n, NodeChangeTypeEnum.Expanded); } }
        protected override void OnAfterCollapse(TreeViewEventArgs e) { base.OnAfterCollapse(e); if (e.Node.Tag is TreeListNode n) {  RaiseNodeChanged(n, NodeChangeTypeEnum.Collapsed); } }
        protected override void OnBeforeLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnBeforeLabelEdit(e);
            var a = new CancelEventArgs(); ShowingEditor?.Invoke(this, a);
            if (a.Cancel) e.CancelEdit = true; else if (e.Node.Tag is TreeListNode n) e.Node.Text = n.GetDisplayText(FirstColumn());
        }
        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            if (!(e.Node.Tag is TreeListNode n)) return;
            e.CancelEdit = true;
            if (e.Label != null) {  n.SetValue(FirstColumn(), e.Label); }
            else n.View.Text = n.Caption();
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            var hit = base.GetNodeAt(e.Location);
            if (hit != null && (e.Button == MouseButtons.Left || OptionsSelection.SelectNodesOnRightClick)) { SelectedNode = hit; }
            base.OnMouseDown(e);
        }
        public TreeListHitInfo CalcHitInfo(Point p)
        {
            var t = HitTest(p);
            var h = new TreeListHitInfo { MousePoint = p, Node = t.Node?.Tag as TreeListNode };
            h.HitInfoType = t.Location switch
            {
                TreeViewHitTestLocations.Label or TreeViewHitTestLocations.Image => HitInfoType.Cell,
                TreeViewHitTestLocations.PlusMinus => HitInfoType.Button,
                TreeViewHitTestLocations.StateImage => HitInfoType.NodeCheckBox,
                TreeViewHitTestLocations.Indent or TreeViewHitTestLocations.RightOfLabel => HitInfoType.Row,
                _ => h.Node != null ? HitInfoType.Row : HitInfoType.Empty
            };
            if (h.Node != null) h.Column = FirstColumn();
            return h;
        }
        public TreeListHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));
        public new TreeListNode GetNodeAt(Point p) => base.GetNodeAt(p)?.Tag as TreeListNode;
        public TreeListNode GetNodeAt(int x, int y) => GetNodeAt(new Point(x, y));
    }
}

