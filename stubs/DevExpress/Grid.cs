// Stands in for DevExpress: DevExpress.XtraGrid (GridControl, GridView, GridColumn), shown through a WinForms DataGridView (own small code).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
    /// <summary>Shows DataSource/DataMember through its MainView (a GridView drawn by a DataGridView), with a footer line for summaries.</summary>
    public partial class GridControl : UserControl, ISupportInitialize
    {
        public const int InvalidRowHandle = -2147483648;
        object dataSource; string dataMember = "";
        BaseView mainView;
        internal readonly Label Footer = new Label { Dock = DockStyle.Bottom, Height = 18, Visible = false, TextAlign = ContentAlignment.MiddleRight };
        /// <summary>
        /// The auto filter row is one text box above the rows, and a row stays if the text occurs
        /// in any shown column. DevExpress differs: its auto filter row gives each column its own
        /// filter cell under the headers.
        /// </summary>
        internal readonly TextBox FilterBox = new TextBox { Dock = DockStyle.Top, Visible = false };

        public GridControl()
        {
            ViewCollection = new List<BaseView>();
            Size = new Size(400, 200);
            Controls.Add(Footer);
            Controls.Add(FilterBox);
            FilterBox.TextChanged += (s, e) => (mainView as GridView)?.ApplyFindText(FilterBox.Text);
            MainView = defaultView = new GridView();
        }
        readonly BaseView defaultView;

        [AttributeProvider(typeof(IListSource))]
        public object DataSource { get { return dataSource; } set { dataSource = value; mainView?.OnDataSourceChanged(); } }
        public string DataMember { get { return dataMember; } set { dataMember = value ?? ""; mainView?.OnDataSourceChanged(); } }
        public List<BaseView> ViewCollection { get; private set; }
        public RepositoryItemCollection RepositoryItems { get; private set; } = new RepositoryItemCollection();

        public BaseView MainView
        {
            get { return mainView; }
            set
            {
                if (mainView == value) return;
                if (mainView != null && mainView.Display != null) Controls.Remove(mainView.Display);
                if (mainView == defaultView) ViewCollection.Remove(defaultView);
                mainView = value;
                if (value == null) return;
                if (!ViewCollection.Contains(value)) ViewCollection.Add(value);
                value.GridControl = this;
                if (value.Display != null) { value.Display.Dock = DockStyle.Fill; Controls.Add(value.Display); value.Display.BringToFront(); }
                value.OnDataSourceChanged();
                ShareMenus();
            }
        }
        /// <summary>The grid's context menu also opens over the rows.</summary>
        void ShareMenus()
        {
            var d = mainView?.Display;
            if (d == null) return;
            d.ContextMenu = ContextMenu;
            d.ContextMenuStrip = ContextMenuStrip;
        }
        protected override void OnContextMenuChanged(EventArgs e) { base.OnContextMenuChanged(e); ShareMenus(); }
        protected override void OnContextMenuStripChanged(EventArgs e) { base.OnContextMenuStripChanged(e); ShareMenus(); }
        public BaseView FocusedView { get { return mainView; } }
        public void RefreshDataSource() { mainView?.OnDataSourceChanged(); }
        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, so setting DataSource or MainView rebinds
        /// at once. DevExpress holds back layout and data updates until EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class RepositoryItemCollection : NotifyingCollection<DevExpress.XtraEditors.Repository.RepositoryItem> { }

    /// <summary>A total shown under a column or per group.</summary>
    public partial class GridSummaryItem
    {
        public GridSummaryItem() { DisplayFormat = "{0}"; }
        public GridSummaryItem(SummaryItemType type, string fieldName, string displayFormat)
        { SummaryType = type; FieldName = fieldName; DisplayFormat = displayFormat ?? "{0}"; }
        public SummaryItemType SummaryType { get; set; }
        public string FieldName { get; set; }
        public string DisplayFormat { get; set; }
        public object Tag { get; set; }

        /// <summary>The total over the given rows.</summary>
        public object Compute(IEnumerable<object> values)
        {
            var list = values.Where(v => v != null && !(v is DBNull)).ToList();
            switch (SummaryType)
            {
                case SummaryItemType.Count: return values.Count();
                case SummaryItemType.Sum: return list.Sum(v => Convert.ToDecimal(v));
                case SummaryItemType.Average: return list.Count == 0 ? (object)null : list.Average(v => Convert.ToDecimal(v));
                case SummaryItemType.Min: return list.Count == 0 ? null : list.Min();
                case SummaryItemType.Max: return list.Count == 0 ? null : list.Max();
                default: return null;
            }
        }
        public string GetDisplayText(object value)
        {
            if (value == null) return "";
            return DisplayFormat.Contains("{") ? string.Format(DisplayFormat, value) : string.Format("{0:" + DisplayFormat + "}", value);
        }
    }
    public partial class GridColumnSummaryItem : GridSummaryItem
    {
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType type, string fieldName, string displayFormat) : base(type, fieldName, displayFormat) { }
    }
    public partial class GridGroupSummaryItem : GridSummaryItem
    {
        public GridGroupSummaryItem() { }
        public GridGroupSummaryItem(SummaryItemType type, string fieldName, GridColumn showInGroupColumnFooter, string displayFormat)
            : base(type, fieldName, displayFormat) { ShowInGroupColumnFooter = showInGroupColumnFooter; }
        public GridColumn ShowInGroupColumnFooter { get; set; }
    }
    public partial class GridSummaryItemCollection : NotifyingCollection<GridSummaryItem> { }
    public partial class GridColumnSummaryItemCollection : GridSummaryItemCollection { }
    public partial class GridGroupSummaryItemCollection : GridSummaryItemCollection { }
}

namespace DevExpress.XtraGrid.Columns
{
    public partial class OptionsColumn
    {
        public OptionsColumn() { AllowEdit = true; AllowSort = DefaultBoolean.Default; AllowGroup = DefaultBoolean.Default; ShowInCustomizationForm = true; AllowFocus = true; }
        public bool AllowEdit { get; set; }
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; }
        public DefaultBoolean AllowSort { get; set; }
        public DefaultBoolean AllowGroup { get; set; }
        public bool ShowInCustomizationForm { get; set; }
    }

    /// <summary>One column of a GridView: field, caption, visibility, sort, group and totals.</summary>
    public partial class GridColumn : Component
    {
        string fieldName = "", caption;
        bool visible; int visibleIndex = -1, width = 75, groupIndex = -1;
        ColumnSortOrder sortOrder = ColumnSortOrder.None;
        public GridColumn()
        {
            OptionsColumn = new OptionsColumn();
            DisplayFormat = new FormatInfo();
            DisplayFormat.Changed += (s, e) => Changed();
            Summary = new GridColumnSummaryItemCollection();
            Summary.Changed += (s, e) => View?.RefreshFooter();
        }
        internal GridView View { get; set; }
        void Changed() { View?.OnColumnsChanged(); }

        public string Name { get; set; }
        public string FieldName { get { return fieldName; } set { fieldName = value ?? ""; Changed(); } }
        public string Caption { get { return string.IsNullOrEmpty(caption) ? fieldName : caption; } set { caption = value; Changed(); } }
        /// <summary>Same as Caption (the code reads and writes it as Text).</summary>
        public string Text { get { return Caption; } set { Caption = value; } }
        public bool Visible
        {
            get { return visible; }
            set { visible = value; if (value && visibleIndex < 0) visibleIndex = View == null ? 0 : View.Columns.Max(c => c.visibleIndex) + 1; if (!value) visibleIndex = -1; Changed(); }
        }
        public int VisibleIndex
        {
            get { return visibleIndex; }
            set { visibleIndex = value; visible = value >= 0; Changed(); }
        }
        public int Width { get { return width; } set { width = value; Changed(); } }
        public ColumnSortOrder SortOrder
        {
            get { return sortOrder; }
            set { sortOrder = value; SortIndex = value == ColumnSortOrder.None ? -1 : (View == null ? 0 : View.NextSortIndex()); View?.ApplySort(); }
        }
        public int SortIndex { get; set; } = -1;
        public int GroupIndex { get { return groupIndex; } set { groupIndex = value; View?.ApplySort(); } }
        public void Group() { GroupIndex = View == null ? 0 : View.Columns.Max(c => c.groupIndex) + 1; }
        public void UnGroup() { GroupIndex = -1; }
        public OptionsColumn OptionsColumn { get; private set; }
        public FormatInfo DisplayFormat { get; private set; }
        public GridColumnSummaryItemCollection Summary { get; private set; }
        public GridSummaryItem SummaryItem { get { if (Summary.Count == 0) Summary.Add(new GridColumnSummaryItem()); return Summary[0]; } }
        DevExpress.XtraEditors.Repository.RepositoryItem columnEdit;
        /// <summary>The editor of the column's cells; a lookup shows its DisplayMember for the cell value.</summary>
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit
        {
            get { return columnEdit; }
            set
            {
                if (columnEdit != null) columnEdit.PropertiesChanged -= EditChanged;
                columnEdit = value;
                if (value != null) value.PropertiesChanged += EditChanged;
                Changed();
            }
        }
        void EditChanged(object sender, EventArgs e) { Changed(); }
        public int AbsoluteIndex { get { return View == null ? -1 : View.Columns.IndexOf(this); } }
        /// <summary>
        /// Does nothing in this stub. In DevExpress it resizes the column to fit its contents.
        /// </summary>
        public void BestFit() { }
        public override string ToString() { return Caption; }
    }

    /// <summary>The columns of a view; Columns["field"] finds one by FieldName.</summary>
    public partial class GridColumnCollection : NotifyingCollection<GridColumn>
    {
        readonly GridView view;
        public GridColumnCollection(GridView view) { this.view = view; }
        protected override void InsertItem(int index, GridColumn item)
        {
            item.View = view;
            if (string.IsNullOrEmpty(item.Name)) item.Name = "col" + item.FieldName;
            base.InsertItem(index, item);
        }
        public GridColumn this[string fieldName] { get { return ColumnByFieldName(fieldName); } }
        public GridColumn ColumnByFieldName(string fieldName)
        {
            return this.FirstOrDefault(c => c.FieldName == fieldName) ?? this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
        }
        public GridColumn ColumnByName(string name) { return this.FirstOrDefault(c => c.Name == name); }
        public GridColumn AddField(string fieldName) { var c = new GridColumn { FieldName = fieldName }; Add(c); return c; }
        public GridColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; return c; }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }

    public partial class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; private set; }
        public GridColumn Column { get; private set; }
        public object Value { get; private set; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public partial class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle) { PrevFocusedRowHandle = prevFocusedRowHandle; FocusedRowHandle = focusedRowHandle; }
        public int PrevFocusedRowHandle { get; private set; }
        public int FocusedRowHandle { get; private set; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    /// <summary>A view of a GridControl's data.</summary>
    public abstract partial class BaseView : Component, ISupportInitialize
    {
        GridControl gridControl;
        public string Name { get; set; }
        public GridControl GridControl
        {
            get { return gridControl; }
            set { if (gridControl == value) return; gridControl = value; if (value != null && value.MainView == null) value.MainView = this; }
        }
        /// <summary>The WinForms control that draws the view inside the GridControl.</summary>
        internal protected abstract Control Display { get; }
        internal protected abstract void OnDataSourceChanged();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }

    public partial class GridOptionsView
    {
        readonly GridView view;
        bool showAutoFilterRow, showFooter, showGroupPanel = true;
        internal GridOptionsView(GridView view) { this.view = view; ShowIndicator = true; ColumnAutoWidth = true; }
        public bool ShowAutoFilterRow { get { return showAutoFilterRow; } set { showAutoFilterRow = value; view.OnOptionsChanged(); } }
        /// <summary>
        /// Only stored: no filter panel is ever drawn in this stub, unlike DevExpress, where this
        /// decides when the filter panel under the rows is shown.
        /// </summary>
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        /// <summary>
        /// Only stored: no group panel is drawn. ShowIndicator and ColumnAutoWidth below are never
        /// applied to the rows either. In DevExpress these show the group panel and the row
        /// indicator, and stretch the columns to the grid's width.
        /// </summary>
        public bool ShowGroupPanel { get { return showGroupPanel; } set { showGroupPanel = value; } }
        public bool ShowFooter { get { return showFooter; } set { showFooter = value; view.RefreshFooter(); } }
        public bool ShowIndicator { get; set; }
        public bool ColumnAutoWidth { get; set; }
    }
    public partial class GridOptionsCustomization
    {
        public GridOptionsCustomization() { AllowFilter = true; AllowGroup = true; AllowSort = true; }
        /// <summary>
        /// AllowFilter and AllowGroup are only stored here; only AllowSort is read, by header
        /// clicks. In DevExpress they turn on the column filter menus and grouping by dragging
        /// headers.
        /// </summary>
        public bool AllowFilter { get; set; }
        public bool AllowGroup { get; set; }
        public bool AllowSort { get; set; }
    }
    public partial class GridOptionsBehavior
    {
        readonly GridView view; bool editable = true;
        internal GridOptionsBehavior(GridView view) { this.view = view; }
        public bool Editable { get { return editable; } set { editable = value; view.OnOptionsChanged(); } }
        public bool ReadOnly { get { return !Editable; } set { Editable = !value; } }
        /// <summary>
        /// Only stored: typing in the rows does not search. DevExpress moves focus to the first
        /// matching cell as the user types.
        /// </summary>
        public bool AllowIncrementalSearch { get; set; }
    }
    public partial class GridOptionsSelection
    {
        readonly GridView view; bool multiSelect;
        internal GridOptionsSelection(GridView view) { this.view = view; EnableAppearanceFocusedCell = true; }
        public bool MultiSelect { get { return multiSelect; } set { multiSelect = value; view.OnOptionsChanged(); } }
        public bool EnableAppearanceFocusedCell { get; set; }
    }
    public partial class GridViewAppearances
    {
        public GridViewAppearances() { Row = new AppearanceObject(); HeaderPanel = new AppearanceObject(); FooterPanel = new AppearanceObject(); FocusedRow = new AppearanceObject(); GroupRow = new AppearanceObject(); }
        public AppearanceObject Row { get; private set; }
        public AppearanceObject HeaderPanel { get; private set; }
        public AppearanceObject FooterPanel { get; private set; }
        public AppearanceObject FocusedRow { get; private set; }
        public AppearanceObject GroupRow { get; private set; }
    }

    /// <summary>
    /// Rows of the GridControl's DataSource in the view's sort order (a DataView of its own over the table);
    /// a row handle is the row's place in that order. Selection is kept by row, so it follows sorting.
    /// </summary>
    public partial class GridView : BaseView
    {
        readonly DataGridView grid = new DataGridView();
        DataView view;          // when the source is a DataTable/DataView
        IList list;             // any other list
        string sourceSort = "";
        readonly HashSet<object> selected = new HashSet<object>();
        int focused = GridControl.InvalidRowHandle;
        int sortSeq;
        bool syncing, bindPending, posted;
        Dictionary<string, string> pendingLayout;
        readonly Dictionary<string, Dictionary<string, string>> lookupTexts = new Dictionary<string, Dictionary<string, string>>();

        public GridView()
        {
            Columns = new GridColumnCollection(this);
            Columns.Changed += (s, e) => OnColumnsChanged();
            OptionsView = new GridOptionsView(this);
            OptionsCustomization = new GridOptionsCustomization();
            OptionsBehavior = new GridOptionsBehavior(this);
            OptionsSelection = new GridOptionsSelection(this);
            Appearance = new GridViewAppearances();
            Appearance.Row.Changed += (s, e) => { if (Appearance.Row.Font != null) grid.DefaultCellStyle.Font = Appearance.Row.Font; };
            Appearance.HeaderPanel.Changed += (s, e) => { if (Appearance.HeaderPanel.Font != null) grid.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font; };
            Appearance.FooterPanel.Changed += (s, e) => { if (GridControl != null && Appearance.FooterPanel.Font != null) GridControl.Footer.Font = Appearance.FooterPanel.Font; };
            GroupSummary = new GridGroupSummaryItemCollection();

            grid.AutoGenerateColumns = false;
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            grid.MultiSelect = false;
            grid.RowHeadersWidth = 24;
            grid.ColumnHeaderMouseClick += (s, e) => HeaderClicked(e.ColumnIndex);
            grid.CellValueChanged += (s, e) =>
            {
                if (syncing || e.RowIndex < 0 || e.ColumnIndex < 0) return;
                var col = Columns.ColumnByFieldName(grid.Columns[e.ColumnIndex].DataPropertyName);
                // The value is already in the row: PostEditor from a handler does not commit it again.
                posted = true;
                try { CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(e.RowIndex, col, grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)); }
                finally { posted = false; }
                RefreshFooter();
            };
            grid.CurrentCellDirtyStateChanged += (s, e) => { if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewCheckBoxCell) grid.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            grid.CurrentCellChanged += (s, e) => { if (!syncing && grid.CurrentCell != null) SetFocused(grid.CurrentCell.RowIndex, false); };
            grid.SelectionChanged += (s, e) =>
            {
                if (syncing) return;
                selected.Clear();
                foreach (DataGridViewRow r in grid.SelectedRows) { var o = RowObject(r.Index); if (o != null) selected.Add(o); }
            };
            grid.CellMouseDown += (s, e) =>
            {
                // A right click focuses the row under the mouse before its menu opens.
                if (e.Button != MouseButtons.Right || e.RowIndex < 0 || e.RowIndex == focused) return;
                if (OptionsSelection.MultiSelect && selected.Contains(RowObject(e.RowIndex))) SetFocused(e.RowIndex, true);
                else FocusedRowHandle = e.RowIndex;
            };
            // Mono raises no RowHeaderMouseClick and leaves the current cell where it was when a row header is clicked.
            grid.MouseClick += (s, e) => { var h = grid.HitTest(e.X, e.Y); if (h.Type == DataGridViewHitTestType.RowHeader && h.RowIndex >= 0 && e.Button == MouseButtons.Left) FocusedRowHandle = h.RowIndex; };
            grid.VisibleChanged += (s, e) => { if (grid.Visible && bindPending) Bind(); };
            grid.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
            grid.Click += (s, e) => Click?.Invoke(this, e);
            grid.KeyDown += (s, e) => KeyDown?.Invoke(this, e);
            grid.DataError += (s, e) => { e.ThrowException = false; };
            grid.CellFormatting += (s, e) =>
            {
                if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
                var gcol = grid.Columns[e.ColumnIndex];
                Dictionary<string, string> map;
                // A lookup column shows the DisplayMember of the cell's value.
                if (lookupTexts.TryGetValue(gcol.DataPropertyName, out map))
                {
                    string shown;
                    if (e.Value != null && map.TryGetValue(Convert.ToString(e.Value, CultureInfo.InvariantCulture), out shown)) { e.Value = shown; e.FormattingApplied = true; }
                }
                // A grouped column shows its value on the first row of each group only.
                var c = Columns.ColumnByFieldName(gcol.DataPropertyName);
                if (e.RowIndex > 0 && c != null && c.GroupIndex >= 0 && !(gcol is DataGridViewCheckBoxColumn)
                    && Equals(GetRowCellValue(e.RowIndex, c.FieldName), GetRowCellValue(e.RowIndex - 1, c.FieldName)))
                { e.Value = ""; e.FormattingApplied = true; }
            };
        }

        internal protected override Control Display { get { return grid; } }

        public GridColumnCollection Columns { get; private set; }
        public GridOptionsView OptionsView { get; private set; }
        public GridOptionsCustomization OptionsCustomization { get; private set; }
        public GridOptionsBehavior OptionsBehavior { get; private set; }
        public GridOptionsSelection OptionsSelection { get; private set; }
        public GridViewAppearances Appearance { get; private set; }
        /// <summary>
        /// Items added here are never computed or shown in this stub. DevExpress shows them in
        /// group rows and group footers.
        /// </summary>
        public GridGroupSummaryItemCollection GroupSummary { get; private set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; }

        public event CellValueChangedEventHandler CellValueChanged;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event EventHandler DoubleClick;
        public event EventHandler Click;
        public event KeyEventHandler KeyDown;

        // ---- data ----
        internal protected override void OnDataSourceChanged()
        {
            view = null; list = null; selected.Clear();
            var gc = GridControl;
            object src = gc == null || gc.DataSource == null ? null : ListBindingHelper.GetList(gc.DataSource, gc.DataMember);
            if (src is DataView dv)
            {
                view = new DataView(dv.Table, dv.RowFilter, dv.Sort, dv.RowStateFilter);
                sourceSort = dv.Sort;
                view.ListChanged += (s, e) => RefreshFooter();
            }
            else list = src as IList;
            if (Columns.Count == 0) PopulateColumns();
            ApplySort();
            focused = RowCount > 0 ? 0 : GridControl.InvalidRowHandle;
            if (RowCount > 0) selected.Add(RowObject(0));
            Bind();
        }

        /// <summary>The auto filter line: keeps the rows where a shown column contains the text.</summary>
        internal void ApplyFindText(string text)
        {
            // With a source that is not a DataTable or DataView the text is ignored. DevExpress
            // filters any bound list.
            if (view == null) return;
            string baseFilter = GridControl?.DataSource is DataView dv ? dv.RowFilter : "";
            var cols = Columns.Where(c => c.Visible && view.Table.Columns.Contains(c.FieldName)).ToList();
            string f = "";
            if (!string.IsNullOrEmpty(text) && cols.Count > 0)
            {
                string like = text.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]");
                f = "(" + string.Join(" OR ", cols.Select(c => "CONVERT([" + c.FieldName + "], 'System.String') LIKE '%" + like + "%'")) + ")";
            }
            view.RowFilter = string.IsNullOrEmpty(baseFilter) ? f : f.Length == 0 ? baseFilter : "(" + baseFilter + ") AND " + f;
            SetFocused(0, true);
            SyncGrid();
            RefreshFooter();
        }

        /// <summary>One visible column per field of the source.</summary>
        public void PopulateColumns()
        {
            var names = new List<string>();
            if (view != null) foreach (DataColumn c in view.Table.Columns) names.Add(c.ColumnName);
            else if (list != null) foreach (PropertyDescriptor pd in ListBindingHelper.GetListItemProperties(list)) names.Add(pd.Name);
            syncing = true;
            try
            {
                int i = 0;
                foreach (var n in names) if (Columns[n] == null) Columns.Add(new GridColumn { FieldName = n, VisibleIndex = i++ });
            }
            finally { syncing = false; }
            if (pendingLayout != null) ApplyLayout(pendingLayout);
            OnColumnsChanged();
        }

        internal int NextSortIndex() { return ++sortSeq; }

        /// <summary>Orders the rows: grouped columns first, then sorted columns in the order their sort was set.</summary>
        internal void ApplySort()
        {
            // Rows from a plain list keep their list order, because sorting and grouping work only
            // through the DataView. DevExpress sorts and groups any bound list.
            if (view == null) return;
            var keys = Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex)
                .Concat(Columns.Where(c => c.GroupIndex < 0 && c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex))
                .Where(c => view.Table.Columns.Contains(c.FieldName))
                .Select(c => "[" + c.FieldName + "]" + (c.SortOrder == ColumnSortOrder.Descending ? " DESC" : " ASC"));
            object keep = FocusedRowHandle >= 0 ? RowObject(FocusedRowHandle) : null;
            string sort = string.Join(", ", keys);
            view.Sort = sort.Length > 0 ? sort : sourceSort;
            if (keep != null) { int i = IndexOfRow(keep); if (i >= 0) focused = i; }
            SyncGrid();
        }

        object RowObject(int handle)
        {
            if (view != null) return handle >= 0 && handle < view.Count ? view[handle].Row : null;
            if (list != null) return handle >= 0 && handle < list.Count ? list[handle] : null;
            return null;
        }
        int IndexOfRow(object row)
        {
            for (int i = 0; i < RowCount; i++) if (ReferenceEquals(RowObject(i), row)) return i;
            return -1;
        }

        public int RowCount { get { return view != null ? view.Count : list != null ? list.Count : 0; } }
        public int DataRowCount { get { return RowCount; } }
        public DataRow GetDataRow(int rowHandle) { return RowObject(rowHandle) as DataRow; }
        public object GetRow(int rowHandle) { return view != null && rowHandle >= 0 && rowHandle < view.Count ? view[rowHandle] : RowObject(rowHandle); }
        public DataRow GetFocusedDataRow() { return GetDataRow(FocusedRowHandle); }
        /// <summary>
        /// Always false, because rows stay flat with no group rows; a grouped column only blanks
        /// repeated values. In DevExpress group rows have negative handles, and this returns true
        /// for them.
        /// </summary>
        public bool IsGroupRow(int rowHandle) { return false; }

        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var row = GetRow(rowHandle);
            if (row == null) return null;
            var pd = TypeDescriptor.GetProperties(row).Find(fieldName, true);
            return pd == null ? null : pd.GetValue(row);
        }
        public object GetRowCellValue(int rowHandle, GridColumn column) { return GetRowCellValue(rowHandle, column.FieldName); }
        public object GetFocusedRowCellValue(string fieldName) { return GetRowCellValue(FocusedRowHandle, fieldName); }
        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            object v = GetRowCellValue(rowHandle, column.FieldName);
            Dictionary<string, string> map; string shown;
            if (v != null && lookupTexts.TryGetValue(column.FieldName, out map) && map.TryGetValue(Convert.ToString(v, CultureInfo.InvariantCulture), out shown)) return shown;
            return column.DisplayFormat.GetDisplayText(v);
        }
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            var row = GetRow(rowHandle);
            var pd = row == null ? null : TypeDescriptor.GetProperties(row).Find(fieldName, true);
            if (pd == null) return;
            pd.SetValue(row, value ?? DBNull.Value);
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, Columns[fieldName], value));
            RefreshFooter();
        }
        public void SetRowCellValue(int rowHandle, GridColumn column, object value) { SetRowCellValue(rowHandle, column.FieldName, value); }

        public int FocusedRowHandle
        {
            get { return focused; }
            set
            {
                SetFocused(value, true);
                // With MultiSelect, focusing a row selects it alone (as a click does).
                if (OptionsSelection.MultiSelect) { selected.Clear(); var o = RowObject(focused); if (o != null) selected.Add(o); SyncGrid(); }
            }
        }
        public GridColumn FocusedColumn
        {
            get { var c = grid.CurrentCell; return c == null ? null : Columns.ColumnByFieldName(grid.Columns[c.ColumnIndex].DataPropertyName); }
        }
        void SetFocused(int handle, bool moveGrid)
        {
            if (RowCount == 0) handle = GridControl.InvalidRowHandle;
            else if (handle < 0 || handle >= RowCount) handle = Math.Max(0, Math.Min(handle, RowCount - 1));
            int prev = focused;
            focused = handle;
            if (moveGrid) SyncGrid();
            if (prev != handle) FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, handle));
        }

        // ---- selection ----
        public void SelectAll()
        {
            if (!OptionsSelection.MultiSelect) return;
            for (int i = 0; i < RowCount; i++) selected.Add(RowObject(i));
            SyncGrid();
        }
        public void ClearSelection() { selected.Clear(); SyncGrid(); }
        public void SelectRow(int rowHandle)
        {
            var o = RowObject(rowHandle);
            if (o == null) return;
            if (!OptionsSelection.MultiSelect) { selected.Clear(); FocusedRowHandle = rowHandle; }
            selected.Add(o);
            SyncGrid();
        }
        public void UnselectRow(int rowHandle) { var o = RowObject(rowHandle); if (o != null) selected.Remove(o); SyncGrid(); }
        public int SelectedRowsCount { get { return GetSelectedRows().Length; } }
        /// <summary>The selected row handles in display order; without MultiSelect, the focused row.</summary>
        public int[] GetSelectedRows()
        {
            if (!OptionsSelection.MultiSelect) return FocusedRowHandle >= 0 && FocusedRowHandle < RowCount ? new[] { FocusedRowHandle } : new int[0];
            var r = new List<int>();
            for (int i = 0; i < RowCount; i++) if (selected.Contains(RowObject(i))) r.Add(i);
            return r.ToArray();
        }

        // ---- editing ----
        public void PostEditor() { if (grid.IsCurrentCellInEditMode && !posted) grid.EndEdit(); }
        public void CloseEditor() { PostEditor(); }
        /// <summary>
        /// Always returns true in this stub. DevExpress returns false when the row fails validation
        /// and is not saved.
        /// </summary>
        public bool UpdateCurrentRow() { PostEditor(); if (GetRow(FocusedRowHandle) is DataRowView rv) rv.EndEdit(); return true; }
        public void RefreshData() { grid.Refresh(); RefreshFooter(); }

        // ---- groups (rows stay flat, ordered by the grouped columns) ----
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }
        public void ClearGrouping() { foreach (var c in Columns) c.UnGroup(); }
        public void ClearSorting() { foreach (var c in Columns) c.SortOrder = ColumnSortOrder.None; }
        public void BestFitColumns() { grid.AutoResizeColumns(); }

        // ---- display ----
        internal void OnOptionsChanged()
        {
            grid.ReadOnly = !OptionsBehavior.Editable;
            grid.MultiSelect = OptionsSelection.MultiSelect;
            if (GridControl != null)
            {
                GridControl.FilterBox.Visible = OptionsView.ShowAutoFilterRow;
                if (!OptionsView.ShowAutoFilterRow) GridControl.FilterBox.Text = "";
            }
        }

        internal void OnColumnsChanged()
        {
            if (syncing) return;
            Bind();
        }

        /// <summary>Value-to-text tables of the lookup columns.</summary>
        void BuildLookups()
        {
            lookupTexts.Clear();
            foreach (var c in Columns)
            {
                var look = c.ColumnEdit as DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase;
                var il = look == null || look.DataSource == null ? null : ListBindingHelper.GetList(look.DataSource, "") as IList;
                if (il == null) continue;
                var props = ListBindingHelper.GetListItemProperties(il);
                var vp = props.Find(look.ValueMember, true);
                var dp = props.Find(string.IsNullOrEmpty(look.DisplayMember) ? look.ValueMember : look.DisplayMember, true);
                var map = new Dictionary<string, string>();
                if (vp != null && dp != null)
                    foreach (var it in il) map[Convert.ToString(vp.GetValue(it), CultureInfo.InvariantCulture)] = Convert.ToString(dp.GetValue(it));
                lookupTexts[c.FieldName] = map;
            }
        }

        /// <summary>Builds the DataGridView's columns and binds it; while the grid is hidden this waits until it is shown.</summary>
        void Bind()
        {
            BuildLookups();
            bindPending = !grid.Visible;
            syncing = true;
            try
            {
                grid.DataSource = null;
                grid.Columns.Clear();
                foreach (var c in bindPending ? Enumerable.Empty<GridColumn>() : Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                {
                    Type t = view != null && view.Table.Columns.Contains(c.FieldName) ? view.Table.Columns[c.FieldName].DataType : typeof(object);
                    DataGridViewColumn gc;
                    var look = c.ColumnEdit as DevExpress.XtraEditors.Repository.RepositoryItemLookUpEditBase;
                    var items = look == null || look.DataSource == null ? null : ListBindingHelper.GetList(look.DataSource, "");
                    if (items != null)
                        gc = new DataGridViewComboBoxColumn
                        {
                            CellTemplate = new LookupCell(), DataSource = items, ValueMember = look.ValueMember,
                            DisplayMember = string.IsNullOrEmpty(look.DisplayMember) ? look.ValueMember : look.DisplayMember,
                            DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing, FlatStyle = FlatStyle.Flat
                        };
                    else gc = t == typeof(bool) ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn();
                    gc.DataPropertyName = c.FieldName;
                    gc.Name = c.FieldName;
                    gc.HeaderText = c.Caption;
                    gc.Width = c.Width;
                    gc.SortMode = DataGridViewColumnSortMode.Programmatic;
                    gc.ReadOnly = !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly;
                    string f = c.DisplayFormat.FormatString;
                    if (f.StartsWith("{0:") && f.EndsWith("}")) f = f.Substring(3, f.Length - 4);
                    if (!f.Contains("{")) gc.DefaultCellStyle.Format = f;
                    if (c.SortOrder != ColumnSortOrder.None) gc.HeaderCell.SortGlyphDirection = c.SortOrder == ColumnSortOrder.Ascending ? SortOrder.Ascending : SortOrder.Descending;
                    grid.Columns.Add(gc);
                }
                if (!bindPending) grid.DataSource = view != null ? (object)view : list;
            }
            finally { syncing = false; }
            OnOptionsChanged();
            SyncGrid();
            RefreshFooter();
        }

        /// <summary>Shows the focused and selected rows in the DataGridView.</summary>
        void SyncGrid()
        {
            if (!grid.Visible || grid.Rows.Count != RowCount || grid.Columns.Count == 0) return;
            syncing = true;
            try
            {
                if (focused >= 0 && focused < grid.Rows.Count)
                {
                    var first = grid.Rows[focused].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                    if (first != null && grid.CurrentCell != first) try { grid.CurrentCell = first; } catch (InvalidOperationException) { }
                }
                bool multi = OptionsSelection.MultiSelect && selected.Count > 0;
                if (multi && selected.Count >= grid.Rows.Count) grid.SelectAll();
                else
                {
                    grid.ClearSelection();
                    if (focused >= 0 && focused < grid.Rows.Count) grid.Rows[focused].Selected = true;
                    if (multi) for (int i = 0; i < grid.Rows.Count; i++) if (selected.Contains(RowObject(i))) grid.Rows[i].Selected = true;
                }
                foreach (DataGridViewColumn gc in grid.Columns)
                {
                    var c = Columns.ColumnByFieldName(gc.DataPropertyName);
                    if (c != null) gc.HeaderCell.SortGlyphDirection = c.SortOrder == ColumnSortOrder.Ascending ? SortOrder.Ascending : c.SortOrder == ColumnSortOrder.Descending ? SortOrder.Descending : SortOrder.None;
                }
            }
            finally { syncing = false; }
        }

        void HeaderClicked(int index)
        {
            if (index < 0 || !OptionsCustomization.AllowSort) return;
            var c = Columns.ColumnByFieldName(grid.Columns[index].DataPropertyName);
            if (c == null) return;
            var next = c.SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
            // A header click drops every other column's sort. DevExpress keeps them when Shift is
            // held, adding the clicked column as a further sort key.
            foreach (var o in Columns) if (o != c && o.SortOrder != ColumnSortOrder.None) o.SortOrder = ColumnSortOrder.None;
            c.SortOrder = next;
        }

        /// <summary>Values of one field over all rows (for totals).</summary>
        IEnumerable<object> FieldValues(string fieldName)
        {
            for (int i = 0; i < RowCount; i++) yield return GetRowCellValue(i, fieldName);
        }

        /// <summary>The footer line: each column's totals.</summary>
        internal void RefreshFooter()
        {
            if (GridControl == null) return;
            var parts = new List<string>();
            foreach (var c in Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                foreach (var s in c.Summary)
                    parts.Add(c.Caption + ": " + s.GetDisplayText(s.Compute(FieldValues(string.IsNullOrEmpty(s.FieldName) ? c.FieldName : s.FieldName))));
            GridControl.Footer.Text = string.Join("    ", parts);
            // The footer is one label that joins every visible column's totals. It appears
            // whenever any summary exists, even with ShowFooter off. DevExpress draws each total
            // under its own column, and only when ShowFooter is on.
            GridControl.Footer.Visible = parts.Count > 0 || OptionsView.ShowFooter;
        }

        /// <summary>Total of one column summary item over the rows shown.</summary>
        public object GetSummaryValue(GridSummaryItem item) { return item.Compute(FieldValues(item.FieldName)); }

        // ---- column chooser ----
        public void ColumnsCustomization()
        {
            // The column chooser is a list of check boxes that shows or hides columns at once.
            // DevExpress's Customization Form lists only hidden columns, which are dragged onto
            // the header panel.
            var f = new Form { Text = "Sütunlar", Size = new Size(220, 300), FormBorderStyle = FormBorderStyle.SizableToolWindow, StartPosition = FormStartPosition.CenterParent };
            var box = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            var cols = Columns.Where(c => c.OptionsColumn.ShowInCustomizationForm).ToList();
            foreach (var c in cols) box.Items.Add(c.Caption, c.Visible);
            box.ItemCheck += (s, e) => cols[e.Index].Visible = e.NewValue == CheckState.Checked;
            f.Controls.Add(box);
            f.Show(GridControl?.FindForm());
        }

        // ---- layout in the registry ----
        public void SaveLayoutToRegistry(string path)
        {
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(path))
                foreach (var c in Columns)
                    key.SetValue(c.FieldName, string.Join(";", c.Visible ? 1 : 0, c.VisibleIndex, c.Width, (int)c.SortOrder, c.SortIndex, c.GroupIndex));
        }
        public void RestoreLayoutFromRegistry(string path)
        {
            using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(path))
            {
                if (key == null) return;
                pendingLayout = key.GetValueNames().ToDictionary(n => n, n => Convert.ToString(key.GetValue(n)));
            }
            ApplyLayout(pendingLayout);
        }
        void ApplyLayout(Dictionary<string, string> layout)
        {
            syncing = true;
            try
            {
                foreach (var c in Columns)
                {
                    string v;
                    if (!layout.TryGetValue(c.FieldName, out v)) continue;
                    var p = v.Split(';').Select(x => int.Parse(x, CultureInfo.InvariantCulture)).ToArray();
                    if (p.Length < 6) continue;
                    c.VisibleIndex = p[0] == 1 ? p[1] : -1;
                    c.Width = p[2];
                    c.GroupIndex = p[5];
                    c.SortOrder = (ColumnSortOrder)p[3];
                    c.SortIndex = p[4];
                }
            }
            finally { syncing = false; }
            ApplySort();
            Bind();
        }

        // ---- export ----
        /// <summary>Rows as tab-separated text: a header line of captions, then one line per row (shown columns, shown text).</summary>
        void WriteTabSeparated(string path)
        {
            var cols = Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
            var sb = new StringBuilder();
            sb.AppendLine(string.Join("\t", cols.Select(c => Clean(c.Caption))));
            for (int i = 0; i < RowCount; i++)
                sb.AppendLine(string.Join("\t", cols.Select(c => Clean(GetRowCellDisplayText(i, c)))));
            File.WriteAllText(path, sb.ToString(), Encoding.UTF8);
        }
        static string Clean(string s) { return (s ?? "").Replace('\t', ' ').Replace("\r", " ").Replace('\n', ' '); }
        /// <summary>
        /// ExportToXls writes the same tab-separated UTF-8 text as ExportToText, not an Excel
        /// workbook as DevExpress does.
        /// </summary>
        public void ExportToXls(string filePath) { WriteTabSeparated(filePath); }
        public void ExportToText(string filePath) { WriteTabSeparated(filePath); }
        public void ExportToPdf(string filePath) { DevExpress.XtraPrinting.PdfText.Write(filePath, TextTable()); }

        /// <summary>The rows as lines of text (for printing).</summary>
        internal List<string[]> TextTable()
        {
            var cols = Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
            var r = new List<string[]> { cols.Select(c => c.Caption).ToArray() };
            for (int i = 0; i < RowCount; i++) r.Add(cols.Select(c => GetRowCellDisplayText(i, c)).ToArray());
            return r;
        }
    }

    /// <summary>A lookup column's cell: the text picked in its list is stored as that item's ValueMember (Mono's combo cell stores the text).</summary>
    class LookupCell : DataGridViewComboBoxCell
    {
        public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
        {
            var il = ListBindingHelper.GetList(DataSource, "") as IList;
            var props = il == null ? null : ListBindingHelper.GetListItemProperties(il);
            PropertyDescriptor vp = props?.Find(ValueMember, true), dp = props?.Find(DisplayMember, true);
            if (vp != null && dp != null)
                foreach (var it in il) if (Convert.ToString(dp.GetValue(it)) == Convert.ToString(formattedValue)) return vp.GetValue(it);
            return base.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter);
        }
        /// <summary>The editor lists the items' texts and opens on the cell's own (Mono's bound editor opens on the last pick).</summary>
        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
            var box = (ComboBox)DataGridView.EditingControl;
            var texts = box.Items.Cast<object>().Select(box.GetItemText).ToArray();
            box.DataSource = null;
            box.Items.AddRange(texts);
            box.SelectedIndex = Array.IndexOf(texts, Convert.ToString(initialFormattedValue));
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    /// <summary>Where a point lies in a grid view.</summary>
    public partial class GridHitInfo
    {
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public bool InRow { get { return RowHandle >= 0; } }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public partial class BandedGridView : GridView { }
}
