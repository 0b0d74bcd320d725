// Stand-in for the DevExpress WinForms controls (not served): the grid control with its grid view
// (rows in columns, grouped by the group columns) and tile view (one tile a row from a template),
// their columns and events, built on System.Windows.Forms.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.TableLayout;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    /// <summary>Shows its DataSource through its MainView.</summary>
    public partial class GridControl : UserControl, ISupportInitialize
    {
        private object dataSource;
        private BaseView mainView;

        public GridControl() { ViewCollection = new ViewCollection { Owner = this }; }

        [Bindable(true)]
        public object DataSource
        {
            get => dataSource;
            set { dataSource = value; DataSourceChanged?.Invoke(this, EventArgs.Empty); mainView?.RefreshData(); }
        }
        public event EventHandler DataSourceChanged;

        public BaseView MainView
        {
            get => mainView;
            set { mainView = value; if (value != null) { value.GridControl = this; Controls.Clear(); Controls.Add(value.ViewControl); value.ViewControl.ContextMenuStrip = ContextMenuStrip; value.RefreshData(); } }
        }

        public ViewCollection ViewCollection { get; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        /// <summary>
        /// BeginInit does nothing in this stub, while a DevExpress grid control defers layout and
        /// data updates until EndInit; here only EndInit acts, by refreshing the main view.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { mainView?.RefreshData(); }

        /// <summary>The rows of the data source, as a list.</summary>
        internal IList GetList()
        {
            object source = dataSource;
            if (source is IListSource listSource) source = listSource.GetList();
            if (source is IList list) return list;
            if (source is IEnumerable enumerable) return enumerable.Cast<object>().ToList();
            return new List<object>();
        }

        protected override void OnContextMenuStripChanged(EventArgs e)
        {
            base.OnContextMenuStripChanged(e);
            if (mainView != null) mainView.ViewControl.ContextMenuStrip = ContextMenuStrip;
        }
    }

    public class ViewCollection : List<BaseView>
    {
        internal GridControl Owner;
        public void AddRange(BaseView[] views) => base.AddRange(views);
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool ReadOnly { get; set; }
        public bool AllowGroup { get; set; } = true;
    }

    /// <summary>A column: the property FieldName of each row, or an unbound value the view asks for.</summary>
    public class GridColumn : Component
    {
        public string Name { get; set; }
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
        /// <summary>
        /// Setting GroupIndex regroups nothing here until the view's RefreshData runs, while in
        /// DevExpress the change regroups the view at once.
        /// </summary>
        public int GroupIndex { get; set; } = -1;
        /// <summary>
        /// No code in this stub reads SortOrder, so rows are never sorted by it; in DevExpress,
        /// setting it sorts the view by the column.
        /// </summary>
        public ColumnSortOrder SortOrder { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public string DisplayFormatString { get; set; }
        public BaseView View { get; internal set; }
        public string GetCaption() => string.IsNullOrEmpty(Caption) ? FieldName : Caption;
    }

    public class TileViewColumn : GridColumn { }

    public class GridColumnCollection : List<GridColumn>
    {
        internal BaseView Owner;
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) Add(c); }
        public new void Add(GridColumn column) { column.View = Owner; base.Add(column); }
        public GridColumn this[string fieldName] => this.FirstOrDefault(c => c.FieldName == fieldName);
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridColumnSortInfoCollection : List<GridColumnSortInfo>
    {
        public void AddRange(GridColumnSortInfo[] infos) => base.AddRange(infos);
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class CustomColumnDataEventArgs : EventArgs
    {
        public CustomColumnDataEventArgs(GridColumn column, int listSourceRowIndex, object row, bool isGetData)
        { Column = column; ListSourceRowIndex = listSourceRowIndex; Row = row; IsGetData = isGetData; }
        public GridColumn Column { get; }
        public int ListSourceRowIndex { get; }
        public object Row { get; }
        public bool IsGetData { get; }
        public bool IsSetData => !IsGetData;
        public object Value { get; set; }
    }

    public delegate void CustomColumnDataEventHandler(object sender, CustomColumnDataEventArgs e);

    public class FocusedRowObjectChangedEventArgs : EventArgs
    {
        public FocusedRowObjectChangedEventArgs(int rowHandle, object row) { RowHandle = rowHandle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }

    public delegate void FocusedRowObjectChangedEventHandler(object sender, FocusedRowObjectChangedEventArgs e);

    public class RowCellCustomDrawEventArgs : EventArgs
    {
        public RowCellCustomDrawEventArgs(int rowHandle, GridColumn column, object cellValue, AppearanceObject appearance)
        { RowHandle = rowHandle; Column = column; CellValue = cellValue; Appearance = appearance; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; }
        public AppearanceObject Appearance { get; }
        public bool Handled { get; set; }
    }

    public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);

    public class ViewAppearances
    {
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject EmptySpace { get; } = new AppearanceObject();
        public AppearanceObject ItemNormal { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
    }

    public class OptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
    }

    /// <summary>
    /// Rows of the grid's data source in view order: a row handle is the row's place in that order,
    /// sorted by the group columns first. Values come from the column's field or, for unbound
    /// columns, from CustomUnboundColumnData.
    /// </summary>
    public abstract class BaseView : Component, ISupportInitialize
    {
        protected IList Source = new List<object>();
        protected List<int> Order = new List<int>();
        private int focusedRowHandle = GridControl.InvalidRowHandle;

        protected BaseView() { Columns = new GridColumnCollection { Owner = this }; }

        public string Name { get; set; }
        public XtraGrid.GridControl GridControl { get; set; }
        public GridColumnCollection Columns { get; }
        public ViewAppearances Appearance { get; } = new ViewAppearances();
        public OptionsBehavior OptionsBehavior { get; } = new OptionsBehavior();
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event FocusedRowObjectChangedEventHandler FocusedRowObjectChanged;
        public event EventHandler DoubleClick;
        public event EventHandler Click;
        public void BeginInit() { }
        public void EndInit() { }

        internal abstract Control ViewControl { get; }

        /// <summary>
        /// RowCount counts only data rows here, the same as DataRowCount; in a DevExpress grid view
        /// it also counts the visible group rows.
        /// </summary>
        public int RowCount => Order.Count;
        public int DataRowCount => Order.Count;

        public int FocusedRowHandle
        {
            get => focusedRowHandle;
            set
            {
                if (focusedRowHandle == value) return;
                SetFocus(value, GetFocusedRow());
            }
        }

        public object GetRow(int rowHandle) => rowHandle >= 0 && rowHandle < Order.Count ? Source[Order[rowHandle]] : null;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public int GetRowHandle(int dataSourceIndex) => Order.IndexOf(dataSourceIndex);
        public int GetDataSourceRowIndex(int rowHandle) => rowHandle >= 0 && rowHandle < Order.Count ? Order[rowHandle] : -1;

        public object GetRowCellValue(int rowHandle, GridColumn column) =>
            rowHandle >= 0 && rowHandle < Order.Count ? GetValue(Order[rowHandle], column) : null;

        public object GetRowCellValue(int rowHandle, string fieldName) => GetRowCellValue(rowHandle, Columns[fieldName]);

        protected object GetValue(int sourceIndex, GridColumn column)
        {
            if (column == null) return null;
            var row = Source[sourceIndex];
            if (column.UnboundType != UnboundColumnType.Bound)
            {
                var e = new CustomColumnDataEventArgs(column, sourceIndex, row, true);
                CustomUnboundColumnData?.Invoke(this, e);
                return e.Value;
            }
            if (row == null || string.IsNullOrEmpty(column.FieldName)) return null;
            var property = TypeDescriptor.GetProperties(row).Find(column.FieldName, false);
            return property?.GetValue(row);
        }

        /// <summary>The columns to group by, outermost first.</summary>
        protected abstract IList<GridColumn> GroupColumns { get; }

        /// <summary>Reads the rows again from the grid's data source and shows them.</summary>
        public void RefreshData()
        {
            object focused = GetFocusedRow();
            Source = GridControl?.GetList() ?? new List<object>();
            var groups = GroupColumns;
            var indexes = Enumerable.Range(0, Source.Count);
            IOrderedEnumerable<int> ordered = null;
            foreach (var column in groups)
            {
                var c = column;
                Func<int, object> key = i => GetValue(i, c) as IComparable ?? Convert.ToString(GetValue(i, c));
                // Keys always sort ascending, whatever the column's SortOrder says, and columns
                // that are not group columns never order the rows; DevExpress sorts group columns
                // descending when told to, and it also sorts by sort columns that do not group.
                ordered = ordered == null ? indexes.OrderBy(key) : ordered.ThenBy(key);
            }
            Order = (ordered ?? indexes).ToList();
            ShowRows();
            int handle = focused == null ? 0 : Order.FindIndex(i => Equals(Source[i], focused));
            if (handle < 0 || Order.Count == 0) handle = Order.Count > 0 ? 0 : GridControl.InvalidRowHandle;
            SetFocus(handle, focused);
        }

        /// <summary>Focuses a row; FocusedRowObjectChanged is raised when the focused row object is another one.</summary>
        private void SetFocus(int handle, object previousRow)
        {
            focusedRowHandle = handle;
            OnFocusedRowChanged();
            var row = GetRow(handle);
            if (!Equals(row, previousRow))
                FocusedRowObjectChanged?.Invoke(this, new FocusedRowObjectChangedEventArgs(handle, row));
        }

        /// <summary>Shows one row again with its current values.</summary>
        public abstract void RefreshRow(int rowHandle);

        protected abstract void ShowRows();
        protected virtual void OnFocusedRowChanged() { }
        protected void RaiseDoubleClick() => DoubleClick?.Invoke(this, EventArgs.Empty);
        protected void RaiseClick() => Click?.Invoke(this, EventArgs.Empty);

        /// <summary>The text of a group header: the group column's caption and value.</summary>
        protected string GroupText(GridColumn column, object value, int count) =>
            $"{column.GetCaption()}: {Convert.ToString(value)} ({count})";
    }

    public abstract class ColumnView : BaseView { }
}

namespace DevExpress.XtraGrid
{
    public partial class GridControl
    {
        public const int InvalidRowHandle = -2147483648;
    }
}
