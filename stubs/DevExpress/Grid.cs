// Stands in for DevExpress: the data grid (DevExpress.XtraGrid and its Columns/Views namespaces) over a virtual-mode WinForms DataGridView.
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Data.Filtering;
using DevExpress.Data.Filtering.Helpers;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }
    public enum ColumnFilterMode { Value, DisplayText }

    public class GridSummaryItem
    {
        public SummaryItemType SummaryType { get; set; }
        public string FieldName { get; set; }
        public string DisplayFormat { get; set; }
    }

    public class GridGroupSummaryItem : GridSummaryItem
    {
        /// <summary>
        /// showInColumn is ignored in this stub; DevExpress keeps it as the column in whose group
        /// footer the summary is shown.
        /// </summary>
        public GridGroupSummaryItem(SummaryItemType summaryType, string fieldName, GridColumn showInColumn, string displayFormat)
        {
            SummaryType = summaryType; FieldName = fieldName; DisplayFormat = displayFormat;
        }
    }

    public class ItemCollection<T> : Collection<T>
    {
        public void AddRange(IEnumerable<T> items) { foreach (var item in items) Add(item); }
    }

    public class GridControl : XtraEditors.Container.EditorContainer, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        object dataSource;
        BaseView mainView;

        public GridControl()
        {
            Grid = new GridSurface { Dock = DockStyle.Fill, VirtualMode = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false,
                EditMode = DataGridViewEditMode.EditProgrammatically, SelectionMode = DataGridViewSelectionMode.FullRowSelect, BackgroundColor = SystemColors.Window, RowHeadersWidth = 24 };
            Grid.Click += (s, e) => OnClick(e);
            Grid.DoubleClick += (s, e) => OnDoubleClick(e);
            Grid.MouseDown += (s, e) => OnMouseDown(e);
            Grid.MouseUp += (s, e) => OnMouseUp(e);
            Grid.MouseMove += (s, e) => OnMouseMove(e);
            Grid.DragOver += (s, e) => OnDragOver(e);
            Grid.DragDrop += (s, e) => OnDragDrop(e);
            Grid.KeyDown += (s, e) => ProcessGridKey?.Invoke(this, e);
            Controls.Add(Grid);
        }

        internal DataGridView Grid { get; }
        public ItemCollection<BaseView> ViewCollection { get; } = new();
        public UserLookAndFeel LookAndFeel { get; } = new();
        public event KeyEventHandler ProcessGridKey;

        public override bool AllowDrop { get => base.AllowDrop; set => base.AllowDrop = Grid.AllowDrop = value; }

        public object DataSource
        {
            get => dataSource;
            set
            {
                if (dataSource is IBindingList old) old.ListChanged -= OnListChanged;
                dataSource = value;
                if (value is IBindingList list) list.ListChanged += OnListChanged;
                mainView?.OnDataSourceChanged();
            }
        }

        public BaseView MainView
        {
            get => mainView;
            set { mainView = value; if (value is not null) { value.GridControl = this; value.OnDataSourceChanged(); } }
        }

        void OnListChanged(object sender, ListChangedEventArgs e) { if (e.ListChangedType != ListChangedType.ItemChanged) mainView?.RefreshData(); else Grid.Invalidate(); }

        public void RefreshDataSource() => mainView?.RefreshData();
        public void BeginInit() { }
        public void EndInit() => mainView?.OnDataSourceChanged();

        internal class GridSurface : DataGridView
        {
            // The surface has a BindingContext of its own: an editor added to it finds it there, and Mono makes none for the form, which would bind the grid again and reset its current cell.
            public GridSurface() { DoubleBuffered = true; BindingContext = new BindingContext(); }
            public event DataGridViewCellMouseEventHandler BeforeCellMouseDown;
            protected override void OnCellMouseDown(DataGridViewCellMouseEventArgs e) { BeforeCellMouseDown?.Invoke(this, e); base.OnCellMouseDown(e); }
            // A grid being disposed clears its selection: DevExpress raises no SelectionChanged then. A click selects its row,
            // then unselects the rows below it: DevExpress raises SelectionChanged once, for the selection the click leaves.
            bool closing, clicking, clicked;
            protected override void OnSelectionChanged(EventArgs e) { if (clicking) clicked = true; else if (!closing) base.OnSelectionChanged(e); }
            protected override void OnMouseDown(MouseEventArgs e)
            {
                clicking = true;
                try { base.OnMouseDown(e); } finally { clicking = false; }
                if (clicked) { clicked = false; OnSelectionChanged(EventArgs.Empty); }
            }
            protected override void Dispose(bool disposing) { closing = true; base.Dispose(disposing); }
            // A key that a KeyDown handler (the form's ProcessGridKey, the view's editor keys) took is not the grid's to move on.
            protected override bool ProcessDataGridViewKey(KeyEventArgs e) => e.Handled || base.ProcessDataGridViewKey(e);
            // Check-box selection: a click, a key or a new current cell leaves the selection; only the view's own calls change it.
            internal Func<bool> KeepsSelection = () => false;
            protected override void SetSelectedRowCore(int rowIndex, bool selected) { if (closing || !KeepsSelection()) base.SetSelectedRowCore(rowIndex, selected); }
        }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith }

    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool AllowShowHide { get; set; } = true;
        public DefaultBoolean AllowGroup { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowSort { get; set; } = DefaultBoolean.Default;
    }

    public class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
        public AutoFilterCondition AutoFilterCondition { get; set; }
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridColumn : Component
    {
        int visibleIndex = -1;
        ColumnSortOrder sortOrder;
        string caption;

        internal ColumnView View { get; set; }
        internal int GroupIndex { get; set; } = -1;
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get => caption ?? FieldName; set { caption = value; View?.LayoutChanged(); } }
        public int Width { get; set; } = 75;
        public RepositoryItem ColumnEdit { get; set; }
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public ColumnSortMode SortMode { get; set; }
        public ColumnFilterMode FilterMode { get; set; }
        public FormatInfo DisplayFormat { get; } = new();
        public AppearanceObject AppearanceCell { get; } = new();
        public AppearanceObject AppearanceHeader { get; } = new();
        public OptionsColumn OptionsColumn { get; } = new();
        public OptionsColumnFilter OptionsFilter { get; } = new();

        public int VisibleIndex { get => visibleIndex; set { visibleIndex = value; View?.LayoutChanged(); } }

        public bool Visible
        {
            get => visibleIndex >= 0;
            set
            {
                if (value == Visible) return;
                VisibleIndex = value ? (View?.Columns.Max(c => c.visibleIndex) ?? -1) + 1 : -1;
            }
        }

        public ColumnSortOrder SortOrder { get => sortOrder; set { sortOrder = value; View?.RefreshData(); } }

        public void Group() { if (GroupIndex < 0) { GroupIndex = View?.Columns.Max(c => c.GroupIndex) + 1 ?? 0; View?.RefreshData(); } }
        public void UnGroup() { if (GroupIndex >= 0) { GroupIndex = -1; View?.RefreshData(); } }
        /// <summary>
        /// Only refreshes the rows in this stub and leaves the filter as it is, whereas DevExpress
        /// removes this column's conditions from the view's filter.
        /// </summary>
        public void ClearFilter() => View?.RefreshData();
        public override string ToString() => Caption;
    }

    public class GridColumnCollection : ItemCollection<GridColumn>
    {
        readonly ColumnView view;
        internal GridColumnCollection(ColumnView view) { this.view = view; }

        public GridColumn this[string fieldName] => this.FirstOrDefault(c => c.FieldName == fieldName);
        public GridColumn ColumnByName(string name) => this.FirstOrDefault(c => c.Name == name);

        protected override void InsertItem(int index, GridColumn item) { item.View = view; base.InsertItem(index, item); view.LayoutChanged(); }
        protected override void RemoveItem(int index) { this[index].View = null; base.RemoveItem(index); view.LayoutChanged(); }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }
    public enum ScrollVisibility { Never, Auto, Always }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }

    public class ColumnViewOptionsView
    {
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public ShowButtonModeEnum ShowButtonMode { get; set; }
    }

    public class RowEventArgs : EventArgs
    {
        public RowEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }

    public class RowObjectEventArgs : RowEventArgs
    {
        public RowObjectEventArgs(int rowHandle, object row) : base(rowHandle) { Row = row; }
        public object Row { get; }
    }

    public delegate void RowObjectEventHandler(object sender, RowObjectEventArgs e);

    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int focusedRowHandle) { FocusedRowHandle = focusedRowHandle; }
        public int FocusedRowHandle { get; }
    }

    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }

    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(GridColumn column, object value, string displayText, int listSourceRowIndex) { Column = column; Value = value; DisplayText = displayText; ListSourceRowIndex = listSourceRowIndex; }
        public GridColumn Column { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
        public int ListSourceRowIndex { get; }
    }

    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public class CustomColumnSortEventArgs : EventArgs
    {
        public CustomColumnSortEventArgs(GridColumn column, int listSourceRowIndex1, int listSourceRowIndex2)
        {
            Column = column; ListSourceRowIndex1 = listSourceRowIndex1; ListSourceRowIndex2 = listSourceRowIndex2;
        }
        public GridColumn Column { get; }
        public int ListSourceRowIndex1 { get; }
        public int ListSourceRowIndex2 { get; }
        public int Result { get; set; }
        public bool Handled { get; set; }
    }

    public delegate void CustomColumnSortEventHandler(object sender, CustomColumnSortEventArgs e);

    public class CustomDrawEventArgs : EventArgs
    {
        public CustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance) { Cache = cache; Bounds = bounds; Appearance = appearance; }
        public GraphicsCache Cache { get; }
        public Graphics Graphics => Cache.Graphics;
        public Rectangle Bounds { get; }
        public AppearanceObject Appearance { get; }
        public bool Handled { get; set; }
    }

    public class RowCellCustomDrawEventArgs : CustomDrawEventArgs
    {
        public RowCellCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, int rowHandle, GridColumn column, GridCellInfo cell)
            : base(cache, bounds, appearance) { RowHandle = rowHandle; Column = column; Cell = cell; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Cell { get; }
    }

    public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);

    public class RowObjectCustomDrawEventArgs : CustomDrawEventArgs
    {
        public RowObjectCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds, AppearanceObject appearance, int rowHandle, object info) : base(cache, bounds, appearance) { RowHandle = rowHandle; Info = info; }
        public int RowHandle { get; }
        public object Info { get; }
    }

    public delegate void RowObjectCustomDrawEventHandler(object sender, RowObjectCustomDrawEventArgs e);

    public class CustomRowCellEventArgs : EventArgs
    {
        public CustomRowCellEventArgs(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
    }

    public class ActiveFilter
    {
        readonly ColumnView view;
        internal ActiveFilter(ColumnView view) { this.view = view; }
        public void Clear() => view.ActiveFilterCriteria = null;
    }

    public class DataController
    {
        readonly ColumnView view;
        internal DataController(ColumnView view) { this.view = view; }
        public int GetControllerRowHandle(int visibleIndex) => view.GetVisibleRowHandle(visibleIndex);
        public int GetListSourceRowIndex(int controllerRow) => view.GetDataSourceRowIndex(controllerRow);
    }

    public class BaseView : Component, ISupportInitialize
    {
        GridControl gridControl;
        int updating;

        public string Name { get; set; }
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event EventHandler GotFocus;

        public GridControl GridControl
        {
            get => gridControl;
            set
            {
                if (gridControl == value) return;
                gridControl = value;
                if (value is null) return;
                var grid = value.Grid;
                grid.MouseDown += (s, e) => MouseDown?.Invoke(this, e);
                grid.MouseUp += (s, e) => MouseUp?.Invoke(this, e);
                grid.MouseMove += (s, e) => MouseMove?.Invoke(this, e);
                grid.Click += (s, e) => Click?.Invoke(this, e);
                grid.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
                grid.GotFocus += (s, e) => GotFocus?.Invoke(this, e);
                Attach(grid);
            }
        }

        internal DataGridView Grid => gridControl?.Grid;
        protected bool Updating => updating > 0;
        protected virtual void Attach(DataGridView grid) { }
        protected internal virtual void OnDataSourceChanged() { }

        public virtual int DataRowCount => 0;
        public virtual object GetRow(int rowHandle) => null;
        public virtual void RefreshData() { }
        public virtual void LayoutChanged() { }
        public void Invalidate() => Grid?.Invalidate();
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (--updating <= 0) { updating = 0; LayoutChanged(); } }
        public void BeginInit() => updating++;
        public void EndInit() => EndUpdate();
    }

    public class ColumnView : BaseView
    {
        IList list;
        readonly List<int> rows = new();
        readonly List<int> display = new();
        readonly List<GroupRowInfo> groups = new();
        object newItem;
        int? focusSource;
        CriteriaOperator filter;
        int focusedHandle = GridControl.InvalidRowHandle;
        bool layingOut, selecting;

        public ColumnView()
        {
            Columns = new GridColumnCollection(this);
            ActiveFilter = new ActiveFilter(this);
            DataController = new DataController(this);
        }

        public GridColumnCollection Columns { get; }
        public ActiveFilter ActiveFilter { get; }
        public DataController DataController { get; }
        public ItemCollection<GridColumnSortInfo> SortInfo { get; } = new();
        public BaseEdit ActiveEditor { get; private set; }

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event SelectionChangedEventHandler SelectionChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CustomColumnSortEventHandler CustomColumnSort;
        public event CancelEventHandler ShowingEditor;
        public event BaseContainerValidateEditorEventHandler ValidatingEditor;
        public event RowObjectEventHandler RowUpdated;

        public CriteriaOperator ActiveFilterCriteria { get => filter; set { filter = value; RefreshData(); } }
        public string ActiveFilterString { get => filter?.ToString() ?? ""; set => ActiveFilterCriteria = CriteriaOperator.Parse(value); }

        protected virtual bool Editable => true;
        protected virtual bool HasNewItemRow => false;
        protected virtual bool MultiSelect => false;
        protected virtual bool CheckBoxSelector => false;
        protected virtual IEnumerable<GridColumn> OrderedVisibleColumns() => Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex);

        #region rows

        protected internal override void OnDataSourceChanged()
        {
            var source = GridControl?.DataSource;
            list = source is IListSource ls ? ls.GetList() : source as IList ?? (source as IEnumerable)?.Cast<object>().ToList();
            if (list is not null && Columns.Count == 0 && AutoPopulateColumns)
                foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(source))
                    if (p.IsBrowsable) Columns.Add(new GridColumn { FieldName = p.Name, Name = "col" + p.Name, VisibleIndex = Columns.Count });
            LayoutChanged();
        }

        protected virtual bool AutoPopulateColumns => true;

        public override int DataRowCount => rows.Count;
        public int RowCount => display.Count;

        public override object GetRow(int rowHandle) =>
            rowHandle == GridControl.NewItemRowHandle ? newItem : rowHandle >= 0 && rowHandle < rows.Count ? list[rows[rowHandle]] : null;

        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        internal int GetDataSourceRowIndex(int rowHandle) => rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : int.MinValue;
        /// <summary>
        /// A data source index with no row gives -1 in this stub, which IsGroupRow takes for the
        /// first group row when there are groups; DevExpress gives GridControl.InvalidRowHandle.
        /// </summary>
        public int GetRowHandle(int dataSourceIndex) => rows.IndexOf(dataSourceIndex);
        public int GetVisibleIndex(int rowHandle) => rowHandle == GridControl.NewItemRowHandle ? display.Count : display.IndexOf(rowHandle);
        public int GetVisibleRowHandle(int visibleIndex) => visibleIndex >= 0 && visibleIndex < display.Count ? display[visibleIndex] : visibleIndex == display.Count && HasNewItemRow ? GridControl.NewItemRowHandle : GridControl.InvalidRowHandle;
        public int GetNextVisibleRow(int rowHandle) => GetVisibleRowHandle(GetVisibleIndex(rowHandle) + 1);
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle;
        public bool IsFilterRow(int rowHandle) => rowHandle == GridControl.AutoFilterRowHandle;
        internal bool IsGroupRow(int rowHandle) => rowHandle < 0 && rowHandle >= -groups.Count;

        public int LocateByValue(string fieldName, object value, params object[] _)
        {
            for (int h = 0; h < rows.Count; h++) if (Equals(GetRowCellValue(h, fieldName), value)) return h;
            return GridControl.InvalidRowHandle;
        }

        public int LocateByValue(int startRowHandle, GridColumn column, object value)
        {
            for (int h = Math.Max(startRowHandle, 0); h < rows.Count; h++) if (Equals(GetRowCellValue(h, column.FieldName), value)) return h;
            return GridControl.InvalidRowHandle;
        }

        public override void RefreshData()
        {
            if (Grid is null || Updating || layingOut) return;
            int focusedSource = focusSource ?? GetDataSourceRowIndex(FocusedRowHandle);
            focusSource = null;
            var selected = GetSelectedRows().Select(GetDataSourceRowIndex).ToList();
            var previous = display.Select(GetDataSourceRowIndex).ToList();
            rows.Clear(); display.Clear(); groups.Clear();
            if (list is not null)
            {
                var evaluator = filter is null ? null : new ExpressionEvaluator(new EvaluatorContextDescriptorDefault(typeof(object)), filter);
                for (int i = 0; i < list.Count; i++)
                    if (evaluator is null || Fits(evaluator, list[i])) rows.Add(i);
                var grouped = Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex).ToList();
                var keys = grouped.Select(c => new GridColumnSortInfo(c, c.SortOrder == ColumnSortOrder.Descending ? c.SortOrder : ColumnSortOrder.Ascending))
                    .Concat(SortInfo).Concat(Columns.Where(c => c.SortOrder != ColumnSortOrder.None).Select(c => new GridColumnSortInfo(c, c.SortOrder))).ToList();
                if (keys.Count > 0) rows.Sort((a, b) => Compare(keys, a, b));
                object[] last = null;
                for (int h = 0; h < rows.Count; h++)
                {
                    var values = grouped.Select(c => GetRowCellValue(h, c)).ToArray();
                    for (int level = 0; level < grouped.Count; level++)
                    {
                        if (last is not null && values.Take(level + 1).SequenceEqual(last.Take(level + 1))) continue;
                        groups.Add(new GroupRowInfo { GroupValue = values[level], Column = grouped[level], Level = level });
                        display.Add(-groups.Count);
                    }
                    last = values;
                    display.Add(h);
                }
            }
            if (display.Select(GetDataSourceRowIndex).SequenceEqual(previous) && Grid.RowCount == display.Count + (HasNewItemRow ? 1 : 0))
            {
                // An open editor the user has not changed shows its cell's value once it changes; what is typed stays.
                if (ActiveEditor is { } editor && Equals(editor.EditValue, editor.OldEditValue) && GetRowCellValue(editRow, editColumn) is var value && !Equals(value, editor.OldEditValue)) editor.SetInitialValue(value);
                Grid.Invalidate();
                return;
            }
            CloseEditor();
            int newFocus = focusedSource >= 0 ? GetRowHandle(focusedSource) : -1;
            newFocus = newFocus >= 0 ? newFocus : rows.Count > 0 ? 0 : GridControl.InvalidRowHandle;
            layingOut = selecting = true;
            try
            {
                Grid.RowCount = 0;
                Grid.RowCount = display.Count + (HasNewItemRow ? 1 : 0);
                int index = display.IndexOf(newFocus), column = FirstColumnIndex();
                if (index >= 0 && column >= 0) Grid.CurrentCell = Grid[column, index];
                Grid.ClearSelection();
                foreach (var source in selected) { int h = GetRowHandle(source); if (h >= 0) SelectRow(h); }
                if (!CheckBoxSelector && Grid.SelectedRows.Count == 0 && index >= 0) Grid.Rows[index].Selected = true;
            }
            finally { layingOut = selecting = false; }
            SetFocus(newFocus);
            Grid.Invalidate();
        }

        static bool Fits(ExpressionEvaluator evaluator, object row)
        {
            try { return evaluator.Fit(row); } catch { return false; }
        }

        int Compare(List<GridColumnSortInfo> keys, int a, int b)
        {
            foreach (var key in keys)
            {
                int result;
                var va = ReadValue(list[a], key.Column.FieldName);
                var vb = ReadValue(list[b], key.Column.FieldName);
                var args = new CustomColumnSortEventArgs(key.Column, a, b);
                if (key.Column.SortMode == ColumnSortMode.Custom) CustomColumnSort?.Invoke(this, args);
                if (args.Handled) result = args.Result;
                else result = Comparer.Default.Compare(va is IComparable || va is null ? va : va.ToString(), vb is IComparable || vb is null ? vb : vb.ToString());
                if (result != 0) return key.SortOrder == ColumnSortOrder.Descending ? -result : result;
            }
            return a.CompareTo(b);
        }

        public void BeginSort() => BeginUpdate();
        public void EndSort() => EndUpdate();
        public void ClearSorting() { SortInfo.Clear(); foreach (var c in Columns) c.SortOrder = ColumnSortOrder.None; }

        public void DeleteRow(int rowHandle)
        {
            if (rowHandle >= 0 && rowHandle < rows.Count && !list.IsFixedSize) { HideEditor(); list.RemoveAt(rows[rowHandle]); RefreshData(); }
        }

        public void DeleteSelectedRows()
        {
            if (list is null || list.IsFixedSize) return;
            HideEditor();
            foreach (var index in GetSelectedRows().Where(h => h >= 0).Select(h => rows[h]).OrderByDescending(i => i)) list.RemoveAt(index);
            RefreshData();
        }

        #endregion

        #region values

        static object ReadValue(object row, string fieldName)
        {
            foreach (var part in (fieldName ?? "").Split('.'))
            {
                if (row is null) return null;
                row = TypeDescriptor.GetProperties(row).Find(part, false)?.GetValue(row);
            }
            return row is DBNull ? null : row;
        }

        public object GetRowCellValue(int rowHandle, GridColumn column) => column.FieldName == CheckBoxSelectorField ? IsRowSelected(rowHandle) : GetRowCellValue(rowHandle, column.FieldName);
        public object GetRowCellValue(int rowHandle, string fieldName) => ReadValue(GetRow(rowHandle), fieldName);

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            var row = GetRow(rowHandle);
            var path = (column.FieldName ?? "").Split('.');
            for (int i = 0; i < path.Length - 1 && row is not null; i++) row = ReadValue(row, path[i]);
            var property = row is null ? null : TypeDescriptor.GetProperties(row).Find(path.Last(), false);
            if (property is null || property.IsReadOnly) return;
            property.SetValue(row, ConvertTo(value, property.PropertyType));
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
            RefreshRow(rowHandle);
        }

        public void SetRowCellValue(int rowHandle, string fieldName, object value) { if (Columns[fieldName] is { } column) SetRowCellValue(rowHandle, column, value); }

        static object ConvertTo(object value, Type type)
        {
            var target = Nullable.GetUnderlyingType(type) ?? type;
            if (value is null || value is DBNull || target.IsInstanceOfType(value)) return value is DBNull ? null : value;
            if (target.IsEnum) return Enum.ToObject(target, value is string s ? Enum.Parse(target, s) : value);
            var converter = TypeDescriptor.GetConverter(target);
            if (value is string text && converter.CanConvertFrom(typeof(string))) return converter.ConvertFromString(text);
            return value is IConvertible ? Convert.ChangeType(value, target) : value;
        }

        internal string GetDisplayText(int rowHandle, GridColumn column, object value)
        {
            var item = GetEditor(rowHandle, column, false);
            var text = item is not null ? item.GetDisplayText(this, value) : column.DisplayFormat.Format(value);
            if (CustomColumnDisplayText is null) return text;
            // A group row gives the data source index of the first data row after it.
            var dataRow = IsGroupRow(rowHandle) ? display.Skip(display.IndexOf(rowHandle)).First(h => h >= 0) : rowHandle;
            var args = new CustomColumnDisplayTextEventArgs(column, value, text, GetDataSourceRowIndex(dataRow));
            CustomColumnDisplayText(this, args);
            return args.DisplayText;
        }

        protected virtual RepositoryItem GetEditor(int rowHandle, GridColumn column, bool forEditing) => column.ColumnEdit;

        #endregion

        #region focus and selection

        public int FocusedRowHandle
        {
            get => focusedHandle;
            set
            {
                if (Grid is null) { focusedHandle = value; return; }
                int index = value == GridControl.NewItemRowHandle ? display.Count : display.IndexOf(value);
                // A handle that matches no row has no effect: only an empty view (RefreshData) has no focused row.
                if (index < 0 || index >= Grid.RowCount) return;
                var column = Grid.CurrentCell?.ColumnIndex ?? FirstColumnIndex();
                if (column < 0) { SetFocus(value); return; }
                var selected = MultiSelect ? Grid.SelectedRows.Cast<DataGridViewRow>().ToList() : null;
                layingOut = selected is not null;
                try { Grid.CurrentCell = Grid[column, index]; }
                finally { layingOut = false; }
                if (selected is not null) { Grid.ClearSelection(); selected.ForEach(r => r.Selected = true); }
                SetFocus(value);
            }
        }

        int FirstColumnIndex() => Grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Visible)?.Index ?? -1;

        void SetFocus(int handle)
        {
            if (handle == focusedHandle) return;
            if (focusedHandle == GridControl.NewItemRowHandle && newItem is not null) BeginInvoke(() => { CommitNewItem(); RefreshData(); });
            focusedHandle = handle;
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(handle));
        }

        public GridColumn FocusedColumn
        {
            get => Grid?.CurrentCell is { } cell ? ColumnAt(cell.ColumnIndex) : null;
            set { var index = ColumnIndex(value); if (index >= 0 && Grid.CurrentCell is { } cell) Grid.CurrentCell = Grid[index, cell.RowIndex]; }
        }

        public int SelectedRowsCount => GetSelectedRows().Length;
        public int[] GetSelectedRows() => Grid is null ? new int[0] : Grid.SelectedRows.Cast<DataGridViewRow>().Select(r => HandleAt(r.Index)).Where(h => h != GridControl.InvalidRowHandle).OrderBy(GetVisibleIndex).ToArray();
        public bool IsRowSelected(int rowHandle) => RowAt(rowHandle) is { } row && row.Selected;
        public void SelectRow(int rowHandle) { if (RowAt(rowHandle) is { } row) Select(() => row.Selected = true); }
        public void UnselectRow(int rowHandle) { if (RowAt(rowHandle) is { } row) Select(() => row.Selected = false); }
        public void ClearSelection() { if (Grid is not null) Select(Grid.ClearSelection); }
        public void SelectAll() { if (Grid is not null) Select(Grid.SelectAll); }
        void Select(Action action) { bool was = selecting; selecting = true; try { action(); } finally { selecting = was; } }
        /// <summary>
        /// Does nothing in this stub; in DevExpress it ends a batch begun by BeginSelection and
        /// then raises SelectionChanged once.
        /// </summary>
        public void EndSelection() { }
        /// <summary>
        /// Scrolls the row to the top every time in this stub, whereas DevExpress scrolls only as
        /// far as it takes to bring the row into view.
        /// </summary>
        public void MakeRowVisible(int rowHandle) { if (RowAt(rowHandle) is { } row) Grid.FirstDisplayedScrollingRowIndex = row.Index; }

        DataGridViewRow RowAt(int rowHandle) { int i = GetVisibleIndex(rowHandle); return Grid is not null && i >= 0 && i < Grid.RowCount ? Grid.Rows[i] : null; }
        protected int HandleAt(int gridRow) => GetVisibleRowHandle(gridRow);
        protected GridColumn ColumnAt(int gridColumn) => gridColumn >= 0 && gridColumn < Grid.ColumnCount ? Grid.Columns[gridColumn].Tag as GridColumn : null;
        int ColumnIndex(GridColumn column) => Grid?.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Tag == column)?.Index ?? -1;

        public void RefreshRow(int rowHandle) { if (RowAt(rowHandle) is { } row) Grid.InvalidateRow(row.Index); }
        public void InvalidateRow(int rowHandle) => RefreshRow(rowHandle);
        public void RefreshRowCell(int rowHandle, GridColumn column) { var row = RowAt(rowHandle); int c = ColumnIndex(column); if (row is not null && c >= 0) Grid.InvalidateCell(c, row.Index); }

        #endregion

        #region layout

        internal const string CheckBoxSelectorField = "DX$CheckboxSelectorColumn";
        GridColumn selectorColumn;

        public override void LayoutChanged()
        {
            if (Grid is null || Updating || layingOut) return;
            layingOut = true;
            try
            {
                CloseEditor();
                Grid.Columns.Clear();
                Grid.MultiSelect = MultiSelect;
                var columns = OrderedVisibleColumns().ToList();
                var properties = list is null ? null : ListBindingHelper.GetListItemProperties(list);
                if (CheckBoxSelector) columns.Insert(0, selectorColumn ??= new GridColumn { FieldName = CheckBoxSelectorField, Caption = "", Width = 24 });
                foreach (var column in columns)
                {
                    var type = properties?.Find(column.FieldName, false)?.PropertyType;
                    bool check = column == selectorColumn || column.ColumnEdit is RepositoryItemCheckEdit || type == typeof(bool) || type == typeof(bool?);
                    DataGridViewColumn gridColumn = check ? new DataGridViewCheckBoxColumn { ThreeState = true } : new DataGridViewTextBoxColumn();
                    gridColumn.Tag = column;
                    gridColumn.HeaderText = column.Caption;
                    gridColumn.Name = column.Name;
                    gridColumn.Width = Math.Max(column.Width, 5);
                    gridColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
                    gridColumn.ReadOnly = true;
                    Grid.Columns.Add(gridColumn);
                }
            }
            finally { layingOut = false; }
            RefreshData();
        }

        protected override void Attach(DataGridView grid)
        {
            grid.CellValueNeeded += (s, e) =>
            {
                var column = ColumnAt(e.ColumnIndex);
                int handle = HandleAt(e.RowIndex);
                if (column is null || IsGroupRow(handle)) return;
                var value = GetRowCellValue(handle, column);
                e.Value = grid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn ? value is bool b ? b ? CheckState.Checked : CheckState.Unchecked : CheckState.Indeterminate : value;
            };
            grid.CellFormatting += (s, e) =>
            {
                var column = ColumnAt(e.ColumnIndex);
                int handle = HandleAt(e.RowIndex);
                if (column is null || IsGroupRow(handle)) return;
                if (grid.Columns[e.ColumnIndex] is not DataGridViewCheckBoxColumn) { e.Value = GetDisplayText(handle, column, GetRowCellValue(handle, column)); e.FormattingApplied = true; }
                var appearance = CellAppearance(handle, column);
                if (!appearance.BackColor.IsEmpty) e.CellStyle.BackColor = appearance.BackColor;
                if (!appearance.ForeColor.IsEmpty) e.CellStyle.ForeColor = appearance.ForeColor;
                if (appearance.Options.UseFont) e.CellStyle.Font = appearance.Font;
            };
            grid.CellPainting += (s, e) => e.Handled = PaintCell(e);
            grid.RowPostPaint += (s, e) => PaintRow(e);
            // The open editor is posted before another cell or row is focused.
            grid.CurrentCellChanged += (s, e) => { CloseEditor(); if (!layingOut && grid.CurrentCell is { } cell) SetFocus(HandleAt(cell.RowIndex)); };
            grid.SelectionChanged += (s, e) => { if (!layingOut) SelectionChanged?.Invoke(this, new SelectionChangedEventArgs()); };
            ((GridControl.GridSurface)grid).KeepsSelection = () => CheckBoxSelector && !selecting;
            ((GridControl.GridSurface)grid).BeforeCellMouseDown += (s, e) =>
            {
                if (e.RowIndex < 0 || e.Button != MouseButtons.Left || selectorColumn is null || ColumnAt(e.ColumnIndex) != selectorColumn) return;
                var row = grid.Rows[e.RowIndex];
                Select(() => row.Selected = !row.Selected);
            };
            grid.CellClick += (s, e) => { if (e.RowIndex >= 0 && ColumnAt(e.ColumnIndex) is { } column && column != selectorColumn) ShowEditor(true); };
            // The click that opened an editor ends in it: its release, and a double click's second release, is the editor's MouseUp.
            grid.CellMouseClick += (s, e) => { ActiveEditor?.Item.RaiseMouseUp(ActiveEditor, e); if (e.RowIndex >= 0) OnRowClick(HandleAt(e.RowIndex), ColumnAt(e.ColumnIndex), e); };
            grid.CellMouseDoubleClick += (s, e) => ActiveEditor?.Item.RaiseMouseUp(ActiveEditor, e);
            grid.ColumnHeaderMouseClick += (s, e) =>
            {
                if (e.Button != MouseButtons.Left || ColumnAt(e.ColumnIndex) is not { } column || column == selectorColumn || column.OptionsColumn.AllowSort == DefaultBoolean.False) return;
                // A click sorts by this column alone; DevExpress adds the column to the sort when
                // Shift is held and clears its sorting when Ctrl is held, keys this stub ignores.
                SortInfo.Clear();
                var order = column.SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
                BeginUpdate();
                foreach (var c in Columns) c.SortOrder = ColumnSortOrder.None;
                column.SortOrder = order;
                EndUpdate();
            };
            grid.KeyDown += (s, e) => { if (!e.Handled && (e.KeyCode == Keys.F2 || e.KeyCode == Keys.Enter)) { ShowEditor(false); e.Handled = true; } };
            // Space on a check box ticks the selector column's row, or opens the check editor, whose box takes the key's release and ticks itself.
            grid.KeyDown += (s, e) => { if (!e.Handled && e.KeyCode == Keys.Space && grid.CurrentCell is DataGridViewCheckBoxCell cell) { if (ColumnAt(cell.ColumnIndex) == selectorColumn) Select(() => grid.CurrentRow.Selected ^= true); else ShowEditor(false); e.Handled = true; } };
            // A character typed on a cell opens its editor and goes into it; a Space on a check box has opened its editor already.
            grid.KeyPress += (s, e) => { if (char.IsControl(e.KeyChar) || ActiveEditor is not null) return; ShowEditor(false); ActiveEditor?.Type(e.KeyChar); e.Handled = true; };
            LayoutChanged();
        }

        void BeginInvoke(Action action) { if (Grid.IsHandleCreated) Grid.BeginInvoke(action); else action(); }

        protected virtual void OnRowClick(int rowHandle, GridColumn column, MouseEventArgs e) { }
        protected virtual AppearanceObject CellAppearance(int rowHandle, GridColumn column) => column.AppearanceCell;
        protected virtual bool PaintCell(DataGridViewCellPaintingEventArgs e) => false;
        protected virtual void PaintRow(DataGridViewRowPostPaintEventArgs e) { }
        internal GroupRowInfo GroupInfo(int rowHandle) => groups[-rowHandle - 1];

        #endregion

        #region editing

        int editRow = GridControl.InvalidRowHandle;
        GridColumn editColumn;

        void ShowEditor(bool byMouse)
        {
            CloseEditor();
            var column = FocusedColumn;
            int handle = FocusedRowHandle;
            if (column is null || Grid?.CurrentCell is not { } cell || IsGroupRow(handle) || handle == GridControl.InvalidRowHandle) return;
            if (!Editable || !column.OptionsColumn.AllowEdit || column == selectorColumn) return;
            var args = new CancelEventArgs();
            ShowingEditor?.Invoke(this, args);
            if (args.Cancel) return;
            var item = GetEditor(handle, column, true) ?? new RepositoryItemTextEdit();
            if (handle == GridControl.NewItemRowHandle && newItem is null)
            {
                var type = ListBindingHelper.GetListItemType(list);
                newItem = type is null || type.IsAbstract ? null : Activator.CreateInstance(type);
                if (newItem is null) return;
            }
            if (column.OptionsColumn.ReadOnly && item is not RepositoryItemButtonEdit) return;
            var editor = item.CreateEditor();
            editor.InplaceReadOnly = column.OptionsColumn.ReadOnly;
            editor.SetInitialValue(GetRowCellValue(handle, column));
            editor.Bounds = Grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
            editor.EditValueChanged += (s, e) => CellValueChanging?.Invoke(this, new CellValueChangedEventArgs(handle, column, editor.EditValue));
            // Escape puts the cell's value back, Enter posts; the focus leaving for another control posts at once.
            editor.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) HideEditor(); else if (e.KeyCode == Keys.Enter) CloseEditor(); else return; e.Handled = true; };
            editor.Leave += (s, e) => { PostEditor(); BeginInvoke(() => { if (ActiveEditor == editor && !editor.ContainsFocus && Form.ActiveForm == Grid.FindForm()) CloseEditor(); }); };
            ActiveEditor = editor;
            editRow = handle;
            editColumn = column;
            Grid.Controls.Add(editor);
            (editor.Inner ?? editor).Focus();
            // An editor opened from the keyboard has its whole text selected, so what is typed replaces it.
            if (!byMouse) editor.SelectAll();
            if (byMouse && editor is CheckEdit check && !column.OptionsColumn.ReadOnly) check.Checked = !check.Checked;
        }

        public bool PostEditor()
        {
            var editor = ActiveEditor;
            var old = editor?.OldEditValue;
            try
            {
                if (editor is null || Equals(editor.EditValue, old) || old is not null && Equals(ConvertTo(editor.EditValue, old.GetType()), old)) return true;
                var args = new BaseContainerValidateEditorEventArgs(editor.EditValue);
                ValidatingEditor?.Invoke(this, args);
                if (!args.Valid) return false;
                SetRowCellValue(editRow, editColumn, args.Value);
                editor.OldEditValue = editor.EditValue;
                return true;
            }
            catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException or ArgumentException) { return false; }
        }

        void HideEditor() { ActiveEditor?.SetInitialValue(ActiveEditor.OldEditValue); CloseEditor(); }

        public void CloseEditor()
        {
            var editor = ActiveEditor;
            if (editor is null) return;
            PostEditor();
            ActiveEditor = null;
            Grid.Controls.Remove(editor);
            BeginInvoke(editor.Dispose);
            Grid.Focus();
        }

        public bool UpdateCurrentRow()
        {
            CloseEditor();
            int handle = FocusedRowHandle;
            if (handle == GridControl.NewItemRowHandle && newItem is not null) { CommitNewItem(); RefreshData(); }
            else if (handle >= 0) RowUpdated?.Invoke(this, new RowObjectEventArgs(handle, GetRow(handle)));
            // Always true in this stub, even when the editor's value is not posted; DevExpress
            // returns false when the row is not saved.
            return true;
        }

        void CommitNewItem()
        {
            var added = newItem;
            newItem = null;
            if (added is null) return;
            if (!list.IsFixedSize) { focusSource = list.Count; list.Add(added); }
            RowUpdated?.Invoke(this, new RowObjectEventArgs(GridControl.NewItemRowHandle, added));
        }

        #endregion
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Row, RowCell, RowIndicator, Column, GroupPanel, EmptyRow }

    public class GridHitInfo
    {
        public int RowHandle { get; internal set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; internal set; }
        public GridHitTest HitTest { get; internal set; }
        public bool InRow => HitTest is GridHitTest.Row or GridHitTest.RowCell or GridHitTest.RowIndicator;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
    }

    public class GridGroupRowInfo
    {
        public GridColumn Column { get; internal set; }
        public object RowKey { get; internal set; }
        public string GroupText { get; set; }
    }

    public class GridCellInfo
    {
        public BaseEditViewInfo ViewInfo { get; internal set; }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.Drawing
{
    public class GridSkinElementsPainter
    {
        public GridSkinElementsPainter(BaseView view) { }
        public HeaderPainter Column { get; } = new();
    }

    public class HeaderPainter
    {
        /// <summary>
        /// Draws a flat box with its caption in this stub, not the skin's column header that
        /// DevExpress draws.
        /// </summary>
        public void DrawObject(ObjectInfoArgs info)
        {
            var g = info.Graphics;
            g.FillRectangle(SystemBrushes.Control, info.Bounds);
            ControlPaint.DrawBorder(g, info.Bounds, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            if (info is HeaderObjectInfoArgs header && header.Caption is not null) TextRenderer.DrawText(g, header.Caption, Control.DefaultFont, info.Bounds, SystemColors.ControlText);
        }

        /// <summary>
        /// Computes nothing in this stub, so info keeps the bounds it came with; DevExpress lays
        /// out the header's inner elements here.
        /// </summary>
        public void CalcObjectBounds(ObjectInfoArgs info) { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum NewItemRowPosition { None, Top, Bottom }
    [Flags] public enum ScrollStyleFlags { None = 0, LiveVertScroll = 1, LiveHorzScroll = 2 }

    public class GridViewAppearances
    {
        public AppearanceObject BandPanel { get; } = new();
        public AppearanceObject BandPanelBackground { get; } = new();
        public AppearanceObject ColumnFilterButton { get; } = new();
        public AppearanceObject ColumnFilterButtonActive { get; } = new();
        public AppearanceObject Empty { get; } = new();
        public AppearanceObject EvenRow { get; } = new();
        public AppearanceObject FilterCloseButton { get; } = new();
        public AppearanceObject FilterPanel { get; } = new();
        public AppearanceObject FocusedCell { get; } = new();
        public AppearanceObject FocusedRow { get; } = new();
        public AppearanceObject FooterPanel { get; } = new();
        public AppearanceObject GroupButton { get; } = new();
        public AppearanceObject GroupFooter { get; } = new();
        public AppearanceObject GroupPanel { get; } = new();
        public AppearanceObject GroupRow { get; } = new();
        public AppearanceObject HeaderPanel { get; } = new();
        public AppearanceObject HeaderPanelBackground { get; } = new();
        public AppearanceObject HideSelectionRow { get; } = new();
        public AppearanceObject HorzLine { get; } = new();
        public AppearanceObject OddRow { get; } = new();
        public AppearanceObject Preview { get; } = new();
        public AppearanceObject Row { get; } = new();
        public AppearanceObject RowSeparator { get; } = new();
        public AppearanceObject SelectedRow { get; } = new();
        public AppearanceObject VertLine { get; } = new();
    }

    public class GridOptionsView : ColumnViewOptionsView
    {
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowAutoFilterRow { get; set; }
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public bool ShowDetailButtons { get; set; } = true;
        public bool ShowGroupedColumns { get; set; }
        public bool ShowIndicator { get; set; } = true;
        public bool ColumnAutoWidth { get; set; } = true;
        public bool ShowHorizontalLines { get; set; } = true;
        public bool ShowVerticalLines { get; set; } = true;
        public bool ShowChildrenInGroupPanel { get; set; }
    }

    public class GridOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public int CheckBoxSelectorColumnWidth { get; set; }
        public bool UseIndicatorForSelection { get; set; } = true;
    }

    public class GridOptionsCustomization
    {
        public bool AllowGroup { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowBandMoving { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
        public bool AllowRowSizing { get; set; }
        public bool ShowBandsInCustomizationForm { get; set; } = true;
    }

    public class GridOptionsBehavior
    {
        public DefaultBoolean AllowAddRows { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowDeleteRows { get; set; } = DefaultBoolean.Default;
        public bool AllowIncrementalSearch { get; set; }
        public bool AutoPopulateColumns { get; set; } = true;
        public bool Editable { get; set; } = true;
        public EditorShowMode EditorShowMode { get; set; }
        public bool AutoExpandAllGroups { get; set; }
    }

    public class GridOptionsFilter
    {
        public bool AllowColumnMRUFilterList { get; set; } = true;
        public bool AllowFilterEditor { get; set; } = true;
        public bool ShowAllTableValuesInFilterPopup { get; set; }
        public bool AllowMRUFilterList { get; set; } = true;
        public bool UseNewCustomFilterDialog { get; set; }
    }

    public class GridOptionsMenu { public bool EnableGroupPanelMenu { get; set; } = true; }
    public class GridOptionsNavigation { public bool EnterMoveNextColumn { get; set; } public bool AutoFocusNewRow { get; set; } }
    public class GridOptionsDetail { public bool EnableMasterViewMode { get; set; } = true; }
    public class GridOptionsFind { public bool AlwaysVisible { get; set; } }

    public class RowStyleEventArgs : RowEventArgs
    {
        public RowStyleEventArgs(int rowHandle, AppearanceObject appearance) : base(rowHandle) { Appearance = appearance; }
        public AppearanceObject Appearance { get; }
        public bool HighPriority { get; set; }
    }

    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    public class RowCellStyleEventArgs : CustomRowCellEventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, AppearanceObject appearance) : base(rowHandle, column) { Appearance = appearance; }
        public AppearanceObject Appearance { get; }
    }

    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public class CustomRowCellEditEventArgs : CustomRowCellEventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, RepositoryItem repositoryItem) : base(rowHandle, column) { RepositoryItem = repositoryItem; }
        public RepositoryItem RepositoryItem { get; set; }
    }

    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public class RowClickEventArgs : MouseEventArgs
    {
        public RowClickEventArgs(MouseEventArgs e, int rowHandle) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { RowHandle = rowHandle; }
        public int RowHandle { get; }
        public bool Handled { get; set; }
    }

    public delegate void RowClickEventHandler(object sender, RowClickEventArgs e);

    public class RowCellClickEventArgs : MouseEventArgs
    {
        public RowCellClickEventArgs(MouseEventArgs e, int rowHandle, GridColumn column) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
    }

    public delegate void RowCellClickEventHandler(object sender, RowCellClickEventArgs e);

    public class ColumnHeaderCustomDrawEventArgs : CustomDrawEventArgs
    {
        public ColumnHeaderCustomDrawEventArgs(GraphicsCache cache, GridColumn column, HeaderObjectInfoArgs info) : base(cache, info.Bounds, new AppearanceObject()) { Column = column; Info = info; }
        public GridColumn Column { get; }
        public HeaderObjectInfoArgs Info { get; }
        public Drawing.HeaderPainter Painter { get; } = new();
    }

    public delegate void ColumnHeaderCustomDrawEventHandler(object sender, ColumnHeaderCustomDrawEventArgs e);

    public class GridView : ColumnView
    {
        public GridViewAppearances Appearance { get; } = new();
        public GridOptionsView OptionsView { get; } = new();
        public GridOptionsSelection OptionsSelection { get; } = new();
        public GridOptionsCustomization OptionsCustomization { get; } = new();
        public GridOptionsBehavior OptionsBehavior { get; } = new();
        public GridOptionsFilter OptionsFilter { get; } = new();
        public GridOptionsMenu OptionsMenu { get; } = new();
        public GridOptionsNavigation OptionsNavigation { get; } = new();
        public GridOptionsDetail OptionsDetail { get; } = new();
        public GridOptionsFind OptionsFind { get; } = new();
        public ItemCollection<GridSummaryItem> GroupSummary { get; } = new();
        public string GroupFormat { get; set; } = "{0}: [#image]{1} {2}";
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int IndicatorWidth { get; set; } = -1;
        public int RowHeight { get; set; } = -1;
        public int RowSeparatorHeight { get; set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public ScrollStyleFlags ScrollStyle { get; set; }
        public ScrollVisibility VertScrollVisibility { get; set; }
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public Rectangle CustomizationFormBounds { get; set; }

        public event RowStyleEventHandler RowStyle;
        public event RowCellStyleEventHandler RowCellStyle;
        public event CustomRowCellEditEventHandler CustomRowCellEdit;
        public event CustomRowCellEditEventHandler CustomRowCellEditForEditing;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event ColumnHeaderCustomDrawEventHandler CustomDrawColumnHeader;
        public event RowObjectCustomDrawEventHandler CustomDrawGroupRow;
        public event RowClickEventHandler RowClick;
        public event RowCellClickEventHandler RowCellClick;

        protected override bool Editable => OptionsBehavior.Editable;
        protected override bool HasNewItemRow => OptionsView.NewItemRowPosition != NewItemRowPosition.None;
        protected override bool MultiSelect => OptionsSelection.MultiSelect;
        protected override bool CheckBoxSelector => OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == GridMultiSelectMode.CheckBoxRowSelect;
        protected override bool AutoPopulateColumns => OptionsBehavior.AutoPopulateColumns;

        /// <summary>
        /// Group rows never collapse in this stub, so this only repaints; in DevExpress groups
        /// start collapsed unless AutoExpandAllGroups is set, and this call expands them.
        /// </summary>
        public void ExpandAllGroups() => Invalidate();
        public void BestFitColumns() => Grid?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);

        public virtual GridHitInfo CalcHitInfo(Point point)
        {
            var info = new GridHitInfo();
            if (Grid is null) return info;
            var hit = Grid.HitTest(point.X, point.Y);
            if (hit.RowIndex >= 0) info.RowHandle = HandleAt(hit.RowIndex);
            info.Column = hit.ColumnIndex >= 0 ? ColumnAt(hit.ColumnIndex) : null;
            // Space below the last row gives None in this stub, whereas DevExpress reports it as
            // EmptyRow.
            info.HitTest = hit.Type switch
            {
                DataGridViewHitTestType.Cell => GridHitTest.RowCell,
                DataGridViewHitTestType.RowHeader => GridHitTest.RowIndicator,
                DataGridViewHitTestType.ColumnHeader => GridHitTest.Column,
                _ => GridHitTest.None
            };
            return info;
        }

        protected override RepositoryItem GetEditor(int rowHandle, GridColumn column, bool forEditing)
        {
            var args = new CustomRowCellEditEventArgs(rowHandle, column, column.ColumnEdit);
            CustomRowCellEdit?.Invoke(this, args);
            if (forEditing) CustomRowCellEditForEditing?.Invoke(this, args);
            return args.RepositoryItem;
        }

        protected override AppearanceObject CellAppearance(int rowHandle, GridColumn column)
        {
            var appearance = new AppearanceObject { BackColor = column.AppearanceCell.Options.UseBackColor ? column.AppearanceCell.BackColor : Color.Empty, ForeColor = column.AppearanceCell.Options.UseForeColor ? column.AppearanceCell.ForeColor : Color.Empty };
            var rowStyle = new RowStyleEventArgs(rowHandle, new AppearanceObject());
            RowStyle?.Invoke(this, rowStyle);
            if (!rowStyle.Appearance.BackColor.IsEmpty) appearance.BackColor = rowStyle.Appearance.BackColor;
            if (!rowStyle.Appearance.ForeColor.IsEmpty) appearance.ForeColor = rowStyle.Appearance.ForeColor;
            RowCellStyle?.Invoke(this, new RowCellStyleEventArgs(rowHandle, column, appearance));
            return appearance;
        }

        protected override void OnRowClick(int rowHandle, GridColumn column, MouseEventArgs e)
        {
            RowClick?.Invoke(this, new RowClickEventArgs(e, rowHandle));
            if (column is not null) RowCellClick?.Invoke(this, new RowCellClickEventArgs(e, rowHandle, column));
        }

        protected override bool PaintCell(DataGridViewCellPaintingEventArgs e)
        {
            var cache = new GraphicsCache(e.Graphics);
            int handle = e.RowIndex < 0 ? GridControl.InvalidRowHandle : HandleAt(e.RowIndex);
            if (e.RowIndex < 0 && ColumnAt(e.ColumnIndex) is { } header && CustomDrawColumnHeader is not null)
            {
                var args = new ColumnHeaderCustomDrawEventArgs(cache, header, new HeaderObjectInfoArgs { Bounds = e.CellBounds, Caption = header.Caption, Cache = cache });
                CustomDrawColumnHeader(this, args);
                return args.Handled;
            }
            if (IsGroupRow(handle)) { e.PaintBackground(e.CellBounds, false); return true; }
            var column = ColumnAt(e.ColumnIndex);
            if (e.RowIndex < 0 || column is null || CustomDrawCell is null) return false;
            var value = GetRowCellValue(handle, column);
            var cell = new GridCellInfo { ViewInfo = e.Value is CheckState ? new CheckEditViewInfo { EditValue = value } : new BaseEditViewInfo { EditValue = value } };
            var draw = new RowCellCustomDrawEventArgs(cache, e.CellBounds, new AppearanceObject { Font = e.CellStyle.Font, BackColor = e.CellStyle.BackColor, ForeColor = e.CellStyle.ForeColor }, handle, column, cell);
            CustomDrawCell(this, draw);
            if (draw.Handled || Equals(cell.ViewInfo.EditValue, value)) return draw.Handled;
            e.PaintBackground(e.CellBounds, (e.State & DataGridViewElementStates.Selected) != 0);
            var state = cell.ViewInfo.EditValue is true ? ButtonState.Checked : cell.ViewInfo.EditValue is false ? ButtonState.Normal : ButtonState.Checked | ButtonState.Inactive;
            ControlPaint.DrawCheckBox(e.Graphics, e.CellBounds.X + (e.CellBounds.Width - 13) / 2, e.CellBounds.Y + (e.CellBounds.Height - 13) / 2, 13, 13, state | ButtonState.Flat);
            return true;
        }

        protected override void PaintRow(DataGridViewRowPostPaintEventArgs e)
        {
            int handle = HandleAt(e.RowIndex);
            if (!IsGroupRow(handle)) return;
            var group = GroupInfo(handle);
            var bounds = e.RowBounds;
            var cache = new GraphicsCache(e.Graphics);
            // {2} is always empty here, where DevExpress puts the group's summary text, and the
            // [#image] mark is dropped instead of being drawn as the group row's image.
            var info = new GridGroupRowInfo { Column = group.Column, RowKey = group, GroupText = string.Format(GroupFormat.Replace("[#image]", ""), group.Column.Caption, GetDisplayText(handle, group.Column, group.GroupValue), "") };
            var args = new RowObjectCustomDrawEventArgs(cache, bounds, Appearance.GroupRow, handle, info);
            CustomDrawGroupRow?.Invoke(this, args);
            if (!args.Handled)
            {
                using var back = new SolidBrush(Appearance.GroupRow.Options.UseBackColor ? Appearance.GroupRow.BackColor : SystemColors.ControlLight);
                e.Graphics.FillRectangle(back, bounds);
                TextRenderer.DrawText(e.Graphics, info.GroupText, Appearance.GroupRow.Options.UseFont ? Appearance.GroupRow.Font : Grid.Font, new Rectangle(bounds.X + 4 + group.Level * 16, bounds.Y, bounds.Width, bounds.Height), SystemColors.ControlText, TextFormatFlags.VerticalCenter);
            }
        }
    }
}
