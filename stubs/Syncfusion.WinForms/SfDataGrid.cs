// Stands in for Syncfusion.WinForms.DataGrid.SfDataGrid (+ .Enums, .Events, .Styles), Syncfusion.WinForms.GridCommon
// and Syncfusion.Data's filter types, on a plain DataGridView. The grid shows the rows of its DataSource in the
// columns given. A click on a column header sorts by that column (a second click reverses it): the grid does not
// reorder its rows but changes SortColumnDescriptions and raises SortColumnsChanged for the owner, which loads the
// rows in that order. A change of View.FilterPredicates raises FilterChanged; there is no filter pop-up here.
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Data;
using Syncfusion.WinForms.DataGrid.Enums;
using Syncfusion.WinForms.DataGrid.Events;
using Syncfusion.WinForms.DataGrid.Styles;
using Syncfusion.WinForms.GridCommon;

namespace Syncfusion.WinForms.DataGrid
{
    public class SfDataGrid : Control, ISupportInitialize
    {
        readonly DataGridView _grid = new DataGridView
        {
            Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, BorderStyle = BorderStyle.None
        };
        object _dataSource;
        bool _raiseSortChanged = true;

        public SfDataGrid()
        {
            Columns = new GridColumnCollection(this);
            View = new GridView(this);
            Controls.Add(_grid);
            _grid.ColumnHeaderMouseClick += Grid_ColumnHeaderMouseClick;
            SortColumnDescriptions.CollectionChanged += (s, e) =>
            {
                ShowSortGlyphs();
                if (_raiseSortChanged) SortColumnsChanged?.Invoke(this, new SortColumnsChangedEventArgs());
            };
            View.FilterPredicates.CollectionChanged += (s, e) => FilterChanged?.Invoke(this, new FilterChangedEventArgs());
        }

        public event EventHandler<SortColumnsChangedEventArgs> SortColumnsChanged;
        public event EventHandler<FilterChangedEventArgs> FilterChanged;

        /// <summary>
        /// Rows are copied from the source when it is set, and again only on View.Refresh. Later
        /// changes to the items or the list are not shown, unlike the real grid, which follows its
        /// bound collection.
        /// </summary>
        public object DataSource { get => _dataSource; set { _dataSource = value; FillRows(); } }
        public GridColumnCollection Columns { get; }
        public ObservableCollection<SortColumnDescription> SortColumnDescriptions { get; } = new ObservableCollection<SortColumnDescription>();
        public GridView View { get; }
        /// <summary>
        /// Edits change only the inner DataGridView's cells and are not written back to the source
        /// items, unlike the real grid.
        /// </summary>
        public bool AllowEditing { get => !_grid.ReadOnly; set => _grid.ReadOnly = !value; }
        /// <summary>
        /// AllowFiltering, FilterPopupMode, ShowGroupDropArea and ShowHeaderToolTip are only stored
        /// here. AutoSizeColumnsMode takes effect only when a column is inserted, and only for
        /// LastColumnFill.
        /// </summary>
        public bool AllowFiltering { get; set; }
        public bool AllowResizingColumns { get => _grid.AllowUserToResizeColumns; set => _grid.AllowUserToResizeColumns = value; }
        public AutoSizeColumnsMode AutoSizeColumnsMode { get; set; }
        public FilterPopupMode FilterPopupMode { get; set; }
        public bool ShowGroupDropArea { get; set; }
        public bool ShowHeaderToolTip { get; set; }
        public SfDataGridStyleInfo Style { get; } = new SfDataGridStyleInfo();

        public void ClearSorting()
        {
            if (SortColumnDescriptions.Count > 0) SortColumnDescriptions.Clear();
        }

        public void ClearFilters()
        {
            if (View.FilterPredicates.Count > 0) View.FilterPredicates.Clear();
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }

        internal void InsertColumn(int index, GridColumn column)
        {
            // Every column, date columns included, is shown as a text box column. A date column
            // only passes its Format on to the cell style.
            var gridColumn = new DataGridViewTextBoxColumn
            {
                Name = column.MappingName, HeaderText = column.HeaderText, SortMode = DataGridViewColumnSortMode.Programmatic
            };
            if (column is GridDateTimeColumn dateColumn) gridColumn.DefaultCellStyle.Format = dateColumn.Format;
            _grid.Columns.Insert(index, gridColumn);
            if (AutoSizeColumnsMode == AutoSizeColumnsMode.LastColumnFill)
                foreach (DataGridViewColumn other in _grid.Columns)
                    other.AutoSizeMode = other.Index == _grid.Columns.Count - 1 ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.NotSet;
        }

        internal void ClearColumns()
        {
            _grid.Rows.Clear();
            _grid.Columns.Clear();
        }

        // Reads each row's value of every column by its MappingName (a property of the item, or a column of a DataRowView).
        internal void FillRows()
        {
            _grid.Rows.Clear();
            var items = _dataSource is IListSource listSource ? listSource.GetList() : _dataSource as IEnumerable;
            if (items == null || Columns.Count == 0) return;
            foreach (var item in items)
            {
                var properties = TypeDescriptor.GetProperties(item);
                _grid.Rows.Add(Columns.Select(c => properties.Find(c.MappingName, true)?.GetValue(item)).ToArray());
            }
        }

        void ShowSortGlyphs()
        {
            foreach (DataGridViewColumn column in _grid.Columns)
            {
                var sort = SortColumnDescriptions.FirstOrDefault(d => d.ColumnName == column.Name);
                column.HeaderCell.SortGlyphDirection = sort == null ? SortOrder.None
                    : sort.SortDirection == ListSortDirection.Ascending ? SortOrder.Ascending : SortOrder.Descending;
            }
        }

        /// <summary>
        /// A left click always replaces all sorting with this one column. No multi-column sort is
        /// built here, unlike the real grid.
        /// </summary>
        void Grid_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left) return;
            var column = Columns[e.ColumnIndex];
            var current = SortColumnDescriptions.FirstOrDefault(d => d.ColumnName == column.MappingName);
            var direction = current != null && current.SortDirection == ListSortDirection.Ascending
                ? ListSortDirection.Descending : ListSortDirection.Ascending;
            _raiseSortChanged = false;
            try
            {
                SortColumnDescriptions.Clear();
                SortColumnDescriptions.Add(new SortColumnDescription { ColumnName = column.MappingName, SortDirection = direction });
            }
            finally
            {
                _raiseSortChanged = true;
            }
            SortColumnsChanged?.Invoke(this, new SortColumnsChangedEventArgs());
        }
    }

    /// <summary>
    /// Only inserts and clears reach the inner grid. Removing or replacing a column changes this
    /// list alone, while the real grid drops or swaps the shown column.
    /// </summary>
    public class GridColumnCollection : Collection<GridColumn>
    {
        readonly SfDataGrid _owner;

        internal GridColumnCollection(SfDataGrid owner) => _owner = owner;

        protected override void InsertItem(int index, GridColumn item)
        {
            base.InsertItem(index, item);
            _owner.InsertColumn(index, item);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            _owner.ClearColumns();
        }
    }

    /// <summary>
    /// Changing MappingName or HeaderText after the column is added does not update the shown
    /// header or cells here.
    /// </summary>
    public class GridColumn
    {
        public string MappingName { get; set; }
        public string HeaderText { get; set; }
    }

    public class GridTextColumn : GridColumn { }

    public class GridDateTimeColumn : GridColumn
    {
        public string Format { get; set; }
    }

    public class SortColumnDescription
    {
        public string ColumnName { get; set; }
        public ListSortDirection SortDirection { get; set; }
    }

    public class GridView
    {
        readonly SfDataGrid _owner;

        internal GridView(SfDataGrid owner) => _owner = owner;

        public ObservableCollection<IFilterDefinition> FilterPredicates { get; } = new ObservableCollection<IFilterDefinition>();

        public void Refresh() => _owner.FillRows();
    }
}

namespace Syncfusion.WinForms.DataGrid.Enums
{
    public enum AutoSizeColumnsMode { None, LastColumnFill }
}

namespace Syncfusion.WinForms.DataGrid.Events
{
    public class SortColumnsChangedEventArgs : EventArgs { }

    public class FilterChangedEventArgs : EventArgs { }
}

namespace Syncfusion.WinForms.DataGrid.Styles
{
    public class SfDataGridStyleInfo
    {
        public BorderStyle BorderStyle { get; set; }
        public GroupDropAreaStyleInfo GroupDropAreaStyle { get; } = new GroupDropAreaStyleInfo();
        public DragPreviewRowStyleInfo DragPreviewRowStyle { get; } = new DragPreviewRowStyleInfo();
    }

    public class GroupDropAreaStyleInfo
    {
        public Color BackColor { get; set; }
    }

    public class DragPreviewRowStyleInfo
    {
        public Color RowCountIndicatorTextColor { get; set; }
    }
}

namespace Syncfusion.WinForms.GridCommon
{
    public enum FilterPopupMode { Default, AdvancedFilter }
}

namespace Syncfusion.Data
{
    public interface IFilterDefinition { }

    public class FilterPredicate
    {
        public FilterType FilterType { get; set; }
        public object FilterValue { get; set; }
        public PredicateType PredicateType { get; set; }
    }

    public enum FilterType
    {
        Equals, NotEquals, GreaterThan, LessThan, GreaterThanOrEqual, LessThanOrEqual,
        Contains, NotContains, StartsWith, NotStartsWith, EndsWith, NotEndsWith
    }

    public enum PredicateType { And, Or }
}
