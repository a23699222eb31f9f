/*
 * The panel binds to one TableDocumentElement through its Changed event. Each change redraws the
 * fields in RefreshFromElement, and each field's handler writes its value back to the element or
 * its grid. The _refreshing flag is set during the redraw so that those handlers do not write back
 * the values just read. ApplyCounts applies the column and row counts by editing the grid directly
 * and then reapplying column sizing. The other handlers set element properties or call
 * NotifyElementChanged.
 */
using PELTENOR.DocComposer.UI.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI
{
    /// <summary>
    /// Panel that edits a TableDocumentElement as a whole: name, number of columns and rows,
    /// headers, grid lines, font and, outside compact mode, each column's header and width.
    /// </summary>
    public class TableElementProperties : UserControl
    {
        private TableDocumentElement _element;
        /// <summary>
        /// This is true while RefreshFromElement copies the element into the fields, so the change
        /// events that copying raises are ignored.
        /// </summary>
        private bool _refreshing;

        [Browsable(false)]
        public TableDocumentElement Element
        {
            get { return _element; }
            set
            {
                // Assigning the same element again returns early, so Changed is never subscribed
                // twice.
                if (ReferenceEquals(_element, value))
                    return;

                // The old element is unhooked so it no longer refreshes this panel.
                if (_element != null)
                    _element.Changed -= Element_Changed;
                _element = value;
                if (_element != null)
                {
                    _element.Changed += Element_Changed;
                    // A new table has no columns yet; it gets the counts the panel shows.
                    if (_element.GridElement.ColumnCount == 0)
                        ApplyCounts();
                }
                RefreshFromElement();
            }
        }

        /// <summary>
        /// True while one of this panel's fields has focus, so a cell change caused by editing here
        /// does not switch the properties view to the cell tab.
        /// </summary>
        [Browsable(false)]
        public bool KeepFocus => ContainsFocus;

        /// <summary>
        /// Compact mode (the side panel) hides the column list, which the table dialog shows.
        /// </summary>
        [Category("Appearance")]
        public bool CompactMode
        {
            get => !GridColumns.Visible;
            // Both visibilities are set together so the label and the list stay in step; the
            // getter reads only the list.
            set => GridColumns.Visible = LabelColumns.Visible = !value;
        }

        public TableElementProperties()
        {
            InitializeComponent();
        }

        public void SetFocus()
        {
            this.SafeInvoke(() =>
            {
                // CanFocus is false while the name box is hidden or disabled, and focus is then
                // left alone. Otherwise the caret goes after the last character.
                if (!TextName.CanFocus)
                    return;
                TextName.Focus();
                TextName.Select(TextName.Text.Length, 0);
            }, true);
        }

        private void Element_Changed(object sender, EventArgs e)
        {
            RefreshFromElement();
        }

        private void RefreshFromElement()
        {
            if (_element == null)
                return;

            _refreshing = true;
            try
            {
                var grid = _element.GridElement;
                TextName.Text = _element.ElementName;
                // The value is clamped because setting it outside Minimum..Maximum throws. For
                // example, a table with 0 columns shows 1, and one with 25 columns shows 20.
                NumericColumns.Value = Math.Max(NumericColumns.Minimum, Math.Min(NumericColumns.Maximum, grid.ColumnCount));
                // Rows need only the upper clamp, because the minimum is 0 and a row count is
                // never negative.
                NumericRows.Value = Math.Min(NumericRows.Maximum, grid.RowCount);
                CheckShowHeaders.Checked = grid.ColumnHeadersVisible;
                CheckShowGridLines.Checked = grid.CellBorderStyle != DataGridViewCellBorderStyle.None;
                CtrlFontSelector.SelectedFont = _element.Font;

                // The list is rebuilt with one row per table column in grid order, so
                // GridColumns_CellValueChanged can treat a row index as a column index.
                GridColumns.Rows.Clear();
                foreach (DataGridViewColumn column in grid.Columns)
                {
                    // Fill columns are listed with 0, as the mapper stores them.
                    var spec = column.Tag as ColumnSizeSpec;
                    GridColumns.Rows.Add(column.HeaderText, spec?.Mode == ColumnSizeMode.Percentage ? spec.Percentage : 0);
                }
            }
            finally
            {
                _refreshing = false;
            }
        }

        /// <summary>
        /// Adds or removes columns and rows at the end until the grid matches the two counts. New
        /// columns are set up as the mapper sets up stored ones.
        /// </summary>
        private void ApplyCounts()
        {
            var grid = _element.GridElement;
            // Example: with 3 columns and the box at 5, "Column 4" and "Column 5" are added.
            // Lowering the box to 2 then removes the last three columns.
            while (grid.ColumnCount < NumericColumns.Value)
            {
                // New columns start as fill columns, and ColumnCount before the add is the new
                // column's index.
                var column = new DataGridViewTextBoxColumn
                {
                    HeaderText = $"Column {grid.ColumnCount + 1}",
                    Name = $"Column {grid.ColumnCount + 1}",
                    SortMode = DataGridViewColumnSortMode.NotSortable,
                    Tag = new ColumnSizeSpec(grid.ColumnCount, ColumnSizeMode.Fill, 100)
                };
                column.HeaderCell.Style.WrapMode = DataGridViewTriState.True;
                column.HeaderCell.Style.Tag = new QWColor(grid.ColumnHeadersDefaultCellStyle.BackColor);
                // Cells copy the template, so each new cell starts in the table's font.
                column.HeaderCell.Style.Font = column.CellTemplate.Style.Font = _element.Font;
                column.CellTemplate.Style.WrapMode = DataGridViewTriState.True;
                grid.Columns.Add(column);
            }
            while (grid.ColumnCount > NumericColumns.Value)
                grid.Columns.RemoveAt(grid.ColumnCount - 1);

            while (grid.RowCount < NumericRows.Value)
                grid.Rows.Add();
            while (grid.RowCount > NumericRows.Value)
                grid.Rows.RemoveAt(grid.RowCount - 1);

            // Sizing runs after every count change, so both new and remaining columns get their
            // fill or percentage widths.
            _element.ApplyColumnSizing();
        }

        private void Counts_ValueChanged(object sender, EventArgs e)
        {
            if (_refreshing || _element == null)
                return;
            // ApplyCounts edits the grid directly, so the panel refreshes itself afterwards to
            // show the counts and the rebuilt column list.
            ApplyCounts();
            RefreshFromElement();
        }

        private void TextName_TextChanged(object sender, EventArgs e)
        {
            if (_refreshing || _element == null)
                return;
            _element.ElementName = TextName.Text;
        }

        private void CheckShowHeaders_CheckedChanged(object sender, EventArgs e)
        {
            if (_refreshing || _element == null)
                return;
            _element.GridElement.ColumnHeadersVisible = CheckShowHeaders.Checked;
            _element.NotifyElementChanged();
        }

        private void CheckShowGridLines_CheckedChanged(object sender, EventArgs e)
        {
            if (_refreshing || _element == null)
                return;
            _element.GridElement.CellBorderStyle = CheckShowGridLines.Checked ? DataGridViewCellBorderStyle.Single : DataGridViewCellBorderStyle.None;
            _element.NotifyElementChanged();
        }

        private void CtrlFontSelector_SelectedFontChanged(object sender, EventArgs e)
        {
            if (_refreshing || _element == null)
                return;
            _element.Font = CtrlFontSelector.SelectedFont;
        }

        /// <summary>
        /// A header or width edited in the column list goes straight to the table's column; a width
        /// of 0 makes the column fill what the others leave.
        /// </summary>
        private void GridColumns_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Row -1 is the list's header row. Rows beyond the table's column count have no column
            // to edit.
            if (_refreshing || _element == null || e.RowIndex < 0 || e.RowIndex >= _element.GridElement.ColumnCount)
                return;

            var column = _element.GridElement.Columns[e.RowIndex];
            var row = GridColumns.Rows[e.RowIndex];
            column.HeaderText = row.Cells[0].Value?.ToString() ?? string.Empty;
            // Text that is not a whole number parses as 0 and so becomes fill. For example, "150"
            // is clamped to 100, "-5" becomes 0 (fill), and "40" gives a 40 % column.
            int.TryParse(row.Cells[1].Value?.ToString(), out int percentage);
            percentage = Math.Max(0, Math.Min(100, percentage));
            // Fill columns keep 100 in their spec, as new columns do, while the list shows them as
            // 0.
            column.Tag = new ColumnSizeSpec(column.Index, percentage > 0 ? ColumnSizeMode.Percentage : ColumnSizeMode.Fill, percentage > 0 ? percentage : 100);
            _element.ApplyColumnSizing();
            _element.NotifyElementChanged();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unhooking here stops an element that outlives the panel from calling back into a
                // disposed control.
                if (_element != null)
                    _element.Changed -= Element_Changed;
                _element = null;
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        private IContainer components;
        private Label LabelName;
        private TextBox TextName;
        private Label LabelCounts;
        private NumericUpDown NumericColumns;
        private NumericUpDown NumericRows;
        private CheckBox CheckShowHeaders;
        private CheckBox CheckShowGridLines;
        private FontSelector CtrlFontSelector;
        private Label LabelColumns;
        private DataGridView GridColumns;

        private void InitializeComponent()
        {
            LabelName = new Label();
            TextName = new TextBox();
            LabelCounts = new Label();
            NumericColumns = new NumericUpDown();
            NumericRows = new NumericUpDown();
            CheckShowHeaders = new CheckBox();
            CheckShowGridLines = new CheckBox();
            CtrlFontSelector = new FontSelector();
            LabelColumns = new Label();
            GridColumns = new DataGridView();
            ((ISupportInitialize)NumericColumns).BeginInit();
            ((ISupportInitialize)NumericRows).BeginInit();
            ((ISupportInitialize)GridColumns).BeginInit();
            SuspendLayout();

            LabelName.AutoSize = true;
            LabelName.Location = new Point(3, 5);
            LabelName.Text = "Name";

            TextName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            TextName.BorderStyle = BorderStyle.FixedSingle;
            TextName.Location = new Point(3, 23);
            TextName.Name = "TextName";
            TextName.Size = new Size(304, 23);
            TextName.TabIndex = 0;
            TextName.TextChanged += TextName_TextChanged;

            LabelCounts.AutoSize = true;
            LabelCounts.Location = new Point(3, 55);
            LabelCounts.Text = "Columns / Rows";

            NumericColumns.Location = new Point(110, 52);
            NumericColumns.Minimum = 1;
            NumericColumns.Maximum = 20;
            NumericColumns.Name = "NumericColumns";
            NumericColumns.Size = new Size(60, 23);
            NumericColumns.TabIndex = 1;
            NumericColumns.Value = 3;
            NumericColumns.ValueChanged += Counts_ValueChanged;

            NumericRows.Location = new Point(176, 52);
            NumericRows.Maximum = 100;
            NumericRows.Name = "NumericRows";
            NumericRows.Size = new Size(60, 23);
            NumericRows.TabIndex = 2;
            NumericRows.Value = 2;
            NumericRows.ValueChanged += Counts_ValueChanged;

            CheckShowHeaders.AutoSize = true;
            CheckShowHeaders.Location = new Point(3, 83);
            CheckShowHeaders.Name = "CheckShowHeaders";
            CheckShowHeaders.TabIndex = 3;
            CheckShowHeaders.Text = "Show headers";
            CheckShowHeaders.CheckedChanged += CheckShowHeaders_CheckedChanged;

            CheckShowGridLines.AutoSize = true;
            CheckShowGridLines.Location = new Point(130, 83);
            CheckShowGridLines.Name = "CheckShowGridLines";
            CheckShowGridLines.TabIndex = 4;
            CheckShowGridLines.Text = "Show grid lines";
            CheckShowGridLines.CheckedChanged += CheckShowGridLines_CheckedChanged;

            CtrlFontSelector.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            CtrlFontSelector.Location = new Point(3, 110);
            CtrlFontSelector.Name = "CtrlFontSelector";
            CtrlFontSelector.Size = new Size(304, 60);
            CtrlFontSelector.TabIndex = 5;
            CtrlFontSelector.SelectedFontChanged += CtrlFontSelector_SelectedFontChanged;

            LabelColumns.AutoSize = true;
            LabelColumns.Location = new Point(3, 178);
            LabelColumns.Text = "Column headers and widths (%, 0 = fill)";

            GridColumns.AllowUserToAddRows = false;
            GridColumns.AllowUserToDeleteRows = false;
            GridColumns.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            GridColumns.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            GridColumns.Columns.Add("Header", "Header");
            GridColumns.Columns.Add(new DataGridViewTextBoxColumn { Name = "Width", HeaderText = "Width %", ValueType = typeof(int) });
            GridColumns.Location = new Point(3, 196);
            GridColumns.Name = "GridColumns";
            GridColumns.RowHeadersVisible = false;
            GridColumns.Size = new Size(304, 14);
            GridColumns.TabIndex = 6;
            GridColumns.CellValueChanged += GridColumns_CellValueChanged;

            AutoScaleMode = AutoScaleMode.Inherit;
            Controls.Add(GridColumns);
            Controls.Add(LabelColumns);
            Controls.Add(CtrlFontSelector);
            Controls.Add(CheckShowGridLines);
            Controls.Add(CheckShowHeaders);
            Controls.Add(NumericRows);
            Controls.Add(NumericColumns);
            Controls.Add(LabelCounts);
            Controls.Add(TextName);
            Controls.Add(LabelName);
            Name = "TableElementProperties";
            Size = new Size(314, 216);
            ((ISupportInitialize)NumericColumns).EndInit();
            ((ISupportInitialize)NumericRows).EndInit();
            ((ISupportInitialize)GridColumns).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
