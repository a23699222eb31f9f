/*
 * Shows a table inside a document as a DataGridView. The constructor wires the grid's events and
 * Dispose detaches them. Header clicks select a whole row or column and set one of two exclusive
 * flags. Any other selection change resets header colours, clears both flags and keeps the
 * selection rectangular, with selection and style events detached meanwhile so the handlers do not
 * re-enter. The Delete key removes a row or column only while its flag is set. Row, column and
 * size changes resize the control and reload image cells, and cell paint draws scaled images and
 * outlines selected cells.
 */
using PELTENOR.DocComposer.UI.Controls;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.UI.WinForms;

namespace PELTENOR.DocComposer.UI
{
    public class TableDocumentElement : BaseDocumentElement
    {
        /// <summary>
        /// Created in OnLoad, not in the constructor. Its StylesChanged event calls OnChange, and
        /// LostFocus asks it whether it holds focus before clearing the selection.
        /// </summary>
        private GridMiniToolbarAdapter _gridToolbarAdapter;
        /// <summary>
        /// Created in the constructor once GridElement exists. The public sizing methods reach it
        /// through ?. so they do nothing after Dispose has set it to null.
        /// </summary>
        private DataGridViewColumnSizer _columnSizer;
        /// <summary>
        /// Set when the grid gains focus while the left button is down, and cleared by the next
        /// MouseUp. Null means no focusing click is pending.
        /// </summary>
        private DateTime? _mouseClickStarted;
        /// <summary>
        /// Cell under the pointer, captured on MouseDown and on Enter. The deferred callback in
        /// HandleMouseTriggeredFocus reads it and resets it to null.
        /// </summary>
        private DataGridViewCell _mouseCellOnClickEvent;
        private bool _fullRowSelected = false;
        /// <summary>
        /// True only after a row header click. The Delete key uses it to decide whether the current
        /// row may be removed.
        /// </summary>
        public bool FullRowSelected
        {
            get => _fullRowSelected;
            private set
            {
                _fullRowSelected = value;
                // Setting the row flag true forces the column flag false; setting it false leaves
                // the column flag as it was. For example, with row=false and column=true,
                // assigning false keeps column=true. So at most one flag is true, and clearing
                // both needs two assignments.
                _fullColumnSelected = !value && _fullColumnSelected;
            }
        }
        private bool _fullColumnSelected = false;
        /// <summary>
        /// True only after a column header click. Its setter mirrors FullRowSelected, so the two
        /// flags exclude each other.
        /// </summary>
        public bool FullColumnSelected
        {
            get => _fullColumnSelected;
            private set
            {
                _fullColumnSelected = value;
                // Setting true clears the row flag; setting false leaves it untouched.
                _fullRowSelected = !value && _fullRowSelected;
            }
        }
        /// <summary>
        /// Pen colour for the 2-pixel outline around the current cell when it is selected; other
        /// selected cells use SELECTED_CELL_COLOR.
        /// </summary>
        private readonly Color CURRENT_CELL_COLOR = Color.FromArgb(84, 196, 196);
        private readonly Color SELECTED_CELL_COLOR = Color.FromArgb(0, 122, 204);
        #region Constructor

        /// <summary>
        /// InitializeComponent must run first because it creates GridElement, which WireEvents and
        /// the later settings use.
        /// </summary>
        public TableDocumentElement()
        {
            InitializeComponent();
            WireEvents();

            // These settings override the designer's MultiSelect=false, so cell ranges can be
            // selected; the selection handlers then keep ranges rectangular.
            GridElement.SelectionMode = DataGridViewSelectionMode.CellSelect;
            GridElement.MultiSelect = true;
            GridElement.Cursor = Cursors.Hand;    

            _columnSizer = new DataGridViewColumnSizer(GridElement);

            // Only columns present at this point are made unsortable.
            foreach (var col in GridElement.Columns)
            {
                ((DataGridViewColumn)col).SortMode = DataGridViewColumnSortMode.NotSortable;
            }
        }

        /// <summary>
        /// Once the base load has run, the toolbar adapter is attached to the grid, and its style
        /// changes are reported through OnChange.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            _gridToolbarAdapter = new GridMiniToolbarAdapter(GridElement);
            _gridToolbarAdapter.StylesChanged += (s, ev) => OnChange();
        }

        #endregion

        #region Event Wiring

        /// <summary>
        /// Subscribes the grid's 22 events. Mouse, click and double-click events are passed on to
        /// this control; size, row and column events resize it; value and style events raise a
        /// property change.
        /// </summary>
        private void WireEvents()
        {
            GridElement.Enter += GridElement_Enter;
            GridElement.MouseEnter += GridElement_MouseEnter;
            GridElement.MouseLeave += GridElement_MouseLeave;
            GridElement.MouseDown += GridElement_MouseDown;
            GridElement.MouseUp += GridElement_MouseUp;
            GridElement.Click += GridElement_Click;
            GridElement.DoubleClick += GridElement_DoubleClick;
            GridElement.SelectionChanged += GridElement_SelectionChanged;
            GridElement.LostFocus += GridElement_LostFocus;
            GridElement.CellValueChanged += GridElement_CellValueChanged;
            GridElement.CellStyleChanged += GridElement_CellStyleChanged;
            GridElement.CellStyleContentChanged += GridElement_CellStyleContentChanged;
            GridElement.ColumnAdded += GridElement_ColumnAdded;
            GridElement.ColumnRemoved += GridElement_ColumnRemoved;
            GridElement.RowsAdded += GridElement_RowsAdded;
            GridElement.RowsRemoved += GridElement_RowsRemoved;
            GridElement.RowHeightChanged += GridElement_RowHeightChanged;
            GridElement.ClientSizeChanged += GridElement_ClientSizeChanged;
            GridElement.KeyDown += GridElement_KeyDown;
            GridElement.CellPainting += GridElement_CellPainting;
            GridElement.ColumnHeaderMouseClick += GridElement_ColumnHeaderMouseClick;
            GridElement.RowHeaderMouseClick += GridElement_RowHeaderMouseClick;
        }
        /// <summary>
        /// Mirrors WireEvents one for one, so Dispose leaves none of these handlers on the grid.
        /// Keep the two lists in step when adding an event.
        /// </summary>
        private void UnwireEvents()
        {
            GridElement.Enter -= GridElement_Enter;
            GridElement.MouseEnter -= GridElement_MouseEnter;
            GridElement.MouseLeave -= GridElement_MouseLeave;
            GridElement.MouseDown -= GridElement_MouseDown;
            GridElement.MouseUp -= GridElement_MouseUp;
            GridElement.Click -= GridElement_Click;
            GridElement.DoubleClick -= GridElement_DoubleClick;
            GridElement.SelectionChanged -= GridElement_SelectionChanged;
            GridElement.LostFocus -= GridElement_LostFocus;
            GridElement.CellValueChanged -= GridElement_CellValueChanged;
            GridElement.CellStyleChanged -= GridElement_CellStyleChanged;
            GridElement.CellStyleContentChanged -= GridElement_CellStyleContentChanged;
            GridElement.ColumnAdded -= GridElement_ColumnAdded;
            GridElement.ColumnRemoved -= GridElement_ColumnRemoved;
            GridElement.RowsAdded -= GridElement_RowsAdded;
            GridElement.RowsRemoved -= GridElement_RowsRemoved;
            GridElement.RowHeightChanged -= GridElement_RowHeightChanged;
            GridElement.ClientSizeChanged -= GridElement_ClientSizeChanged;
            GridElement.KeyDown -= GridElement_KeyDown;
            GridElement.CellPainting -= GridElement_CellPainting;
            GridElement.ColumnHeaderMouseClick -= GridElement_ColumnHeaderMouseClick;
            GridElement.RowHeaderMouseClick -= GridElement_RowHeaderMouseClick;
        }

        /// <summary>
        /// Events are detached before the helpers are disposed, so a grid event raised during
        /// teardown cannot reach a handler that uses them. Nulling the fields turns later sizing
        /// calls into no-ops.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UnwireEvents();
                components?.Dispose();
                _columnSizer?.Dispose();
                _columnSizer = null;
                _gridToolbarAdapter?.Dispose();
                _gridToolbarAdapter = null;
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Helper Functions

        /// <summary>
        /// Called from the grid's Enter event. It records the time and the cell under the pointer,
        /// converting screen MousePosition into grid client coordinates, so
        /// HandleMouseTriggeredFocus can tell a mouse-driven focus from Tab.
        /// </summary>
        private void HandleGridElementFocus()
        {
            //Only interested in mouse clicks for this method. User may use tab key or other methods to obtain focus.
            if ((MouseButtons & MouseButtons.Left) == MouseButtons.Left)
            {
                _mouseClickStarted = DateTime.UtcNow;
                Point clientClick = GridElement.PointToClient(MousePosition);
                _mouseCellOnClickEvent = GridElement.GetCellAt(clientClick);
            }
        }

        /// <summary>
        /// Runs on MouseUp and acts at most once per recorded focus, because the timestamp is
        /// cleared before anything else. If MouseUp comes more than 500 ms after focus, nothing
        /// happens: focus at t and release at t+800 ms returns early, while release at t+300 ms
        /// schedules the selection. Math.Abs counts a negative difference by its size.
        /// </summary>
        private void HandleMouseTriggeredFocus()
        {
            if (!_mouseClickStarted.HasValue) return;

            DateTime start = _mouseClickStarted.Value;
            _mouseClickStarted = null;

            if (Math.Abs((DateTime.UtcNow - start).TotalMilliseconds) > 500) return;
            // BeginInvoke posts the work to the UI message queue, so it runs after the grid has
            // finished its own handling of this mouse event. The grid's default selection then
            // does not replace the one set here.
            this.BeginInvoke(new Action(() =>
            {
                var cell = _mouseCellOnClickEvent;
                _mouseCellOnClickEvent = null;

                // When no cell was under the pointer, the first displayed cell is used instead.
                // With an empty grid both are null and the selection is left alone.
                if (cell == null) cell = GridElement.FirstDisplayedCell;
                if (cell == null) return;
                GridElement.EnforceSingleCellSelection(cell.RowIndex, cell.ColumnIndex);
            }));
        }

        /// <summary>
        /// Returns the index of the first visible column or -1 if there are no visible columns.
        /// </summary>
        /// <returns></returns>
        private int GetFirstVisibleColumnIndex()
        {
            // Walks the Columns collection in Index order, not DisplayIndex, so with reordered
            // columns the result may not be the leftmost one on screen.
            foreach (DataGridViewColumn col in GridElement.Columns)
                if (col.Visible) return col.Index;
            return -1;
        }

        /// <summary>
        /// Returns the index of the first visible row or -1 if there are no visible rows.
        /// </summary>
        private int GetFirstVisibleRowIndex()
        {
            // The new-row placeholder is skipped, so a grid holding only that row returns -1.
            foreach (DataGridViewRow row in GridElement.Rows)
                if (!row.IsNewRow && row.Visible) return row.Index;
            return -1;
        }
        public void StartAutoSizingColumns()
        {
            // The minimum column width of 5 is shared with ApplyColumnSizing; change both
            // together.
            _columnSizer?.StartAutoRecalculate(minColumnWidth: 5);
        }
        public void StopAutoSizingColumns()
        {
            _columnSizer?.StopAutoRecalculate();
        }
        public void ApplyColumnSizing()
        {
            _columnSizer?.ApplyColumnSizing(minColumnWidth: 5);
        }
        /// <summary>
        /// Returns false only when no row is current or the row flag is clear. Once the row path
        /// applies it returns true even if the user declines. The Delete key is then consumed and
        /// column deletion is not tried. A row with no data is removed without a prompt.
        /// </summary>
        private bool TryPerformDeleteCurrentRow()
        {
            if (GridElement.CurrentRow == null || !FullRowSelected) return false;
            
            bool confirmDelete = true;
            if (RowContainsData(GridElement.CurrentRow.Index))
            {
                confirmDelete = MessageBox.Show("Removing this row will also remove the data it contains." + Environment.NewLine + Environment.NewLine + "Do you wish to continue?", "Remove Row", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes;
            }
            if (confirmDelete)
            {
                GridElement.Rows.Remove(GridElement.CurrentRow);
            }
            return true;
        }
        /// <summary>
        /// Needs a current cell and the column flag. When only one column remains, a warning is
        /// shown and nothing is removed. For example, ColumnCount 1 gives the message and returns
        /// true, so the table never loses its last column through this path.
        /// </summary>
        private bool TryPerformDeleteCurrentColumn()
        {
            if (GridElement.CurrentCell == null || !FullColumnSelected) return false;
            if (GridElement.ColumnCount < 2)
            {
                MessageBox.Show("Operation was canceled." + Environment.NewLine + "The table must have at least one column.", "Remove Column", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return true;
            }

            bool confirmDelete = true;
            if (ColumnContainsData(GridElement.CurrentCell.ColumnIndex))
            {
                confirmDelete = MessageBox.Show("Removing this column will also remove the data it contains." + Environment.NewLine + Environment.NewLine + "Do you wish to continue?", "Remove Column", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes;
            }
            if (confirmDelete)
            {
               GridElement.Columns.RemoveAt(GridElement.CurrentCell.ColumnIndex);
            }
            return true;
        }
        /// <summary>
        /// An index outside 0..Rows.Count-1 returns false. A cell counts as data when its value's
        /// string form is not empty or whitespace. A value of 0 counts, because its string is "0";
        /// a value of "  " does not.
        /// </summary>
        public bool RowContainsData(int rowIndex)
        {
            if (rowIndex < 0 || rowIndex >= GridElement.Rows.Count) return false;
            var selectedRow = GridElement.Rows[rowIndex];

            for (int i = 0; i < GridElement.Columns.Count; i++)
            {
                var val = selectedRow.Cells[i].Value;
                if (val != null && !string.IsNullOrWhiteSpace(val.ToString()))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Checks every row, including a new-row placeholder if one exists, and uses the same
        /// whitespace rule as RowContainsData.
        /// </summary>
        public bool ColumnContainsData(int columnIndex)
        {
            if (columnIndex < 0 || columnIndex >= GridElement.Columns.Count) return false;
            for (int i = 0; i < GridElement.Rows.Count; i++)
            {
                var val = GridElement.Rows[i].Cells[columnIndex].Value;
                if (val != null && !string.IsNullOrWhiteSpace(val.ToString()))
                    return true;
            }
            return false;
        }

        #endregion

        #region Current Grid Cell Handling

        /// <summary>
        /// The dialog is modal and disposed on close. OnChange runs whatever the dialog result was,
        /// so callers always hear about a possible edit.
        /// </summary>
        public override void OpenEditDialog()
        {
            using (var f = new AddEditTableElementDialog(this)) f.ShowDialog(this);
            OnChange();
        }
        /// <summary>
        /// Same pattern as OpenEditDialog, with the single-cell dialog.
        /// </summary>
        public void OpenEditCellDialog()
        {
            using (var f = new EditTableCellElementDialog(this)) f.ShowDialog(this);
            OnChange();
        }
        #endregion

        #region Painting and Resizing Related

        /// <summary>
        /// Reloads the Value of every image cell at its owning column's current width. A cell
        /// without TableCellImageInfo in its Tag gets a fresh info at 100 percent width. Called
        /// after every height adjustment, so images follow column width changes.
        /// </summary>
        private void ResizeGridCellImages()
        {
            foreach (DataGridViewRow row in GridElement.Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    if (cell is DataGridViewImageCell imageCell)
                    {
                        TableCellImageInfo imageInfo = imageCell.Tag as TableCellImageInfo;
                        if (imageInfo == null)
                        {
                            imageInfo = new TableCellImageInfo();
                            imageInfo.WidthPercentage = 100;
                        }
                        
                        // A new handler and image are made per cell on each call; the old Value is
                        // simply replaced.
                        var documentImageHandler = new QWDocumentImageHandler(imageInfo.ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
                        imageCell.Value = documentImageHandler.LoadImageNoLock(imageInfo.WidthPercentage, imageCell.OwningColumn.Width, 2);
                    }
                }
            }
        }

        /// <summary>
        /// Height follows the grid's preferred height at the current width. The container adds its
        /// padding (the grid docks inside it), and the control matches the container.
        /// </summary>
        private void AdjustUserControlHeight()
        {
            // A proposed height of 0 with the current width lets the grid report the height its
            // rows need at that width, since rows autosize to their cells.
            GridElement.Height = GridElement.GetPreferredSize(new Size(GridElement.Width, 0)).Height;
            // The grid is docked inside ElementContainer, so the container must be taller by its
            // vertical padding, and the control then takes the container's height.
            ElementContainer.Height = GridElement.Height + ElementContainer.Padding.Vertical;
            this.Height = ElementContainer.Height;
            this.Refresh();
            ResizeGridCellImages();
        }
        /// <summary>
        /// Cells that are not image cells are painted with the requested parts, and the caller sets
        /// Handled. Image cells ignore most of parts. They paint the background and content
        /// background, then draw an image loaded again at the cell width and shrunk to fit the
        /// content area.
        /// </summary>
        private void PaintCellContent(DataGridViewCellPaintingEventArgs e, DataGridViewPaintParts parts)
        {
            DataGridViewImageCell imageCell = GridElement.Rows[e.RowIndex].Cells[e.ColumnIndex] as DataGridViewImageCell;
            if (imageCell == null)
            {
                e.Paint(e.CellBounds, parts);
                return;
            }

            // Handled is set before drawing so the grid does not paint its own image on top.
            e.Handled = true;
            e.PaintBackground(e.ClipBounds, true);
            e.Paint(e.ClipBounds, DataGridViewPaintParts.ContentBackground);

            if (e.Value is Image)
            {
                Rectangle rec = e.CellBounds;
                TableCellImageInfo imageInfo = imageCell.Tag as TableCellImageInfo;
                if (imageInfo == null)
                {
                    imageInfo = new TableCellImageInfo();
                    imageInfo.WidthPercentage = 100;
                }

                var imageHandler = new QWDocumentImageHandler(imageInfo.ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
                Image resizedImage = imageHandler.LoadImageNoLock(imageInfo.WidthPercentage, rec.Width, 2);

                Padding padding = e.CellStyle.Padding;
                int contentAreaWidth = Math.Max(0, rec.Width - padding.Left - padding.Right);

                int drawWidth = resizedImage.Width;
                int drawHeight = resizedImage.Height;

                if (imageInfo.WidthPercentage < 100)
                {
                    // A percentage below 100 narrows the area, and the padding is subtracted again
                    // from the scaled width. For example, width 200 with padding 2+2 gives 196; at
                    // 50 percent that is (int)(196*0.5)-2-2 = 94.
                    contentAreaWidth = (int)(contentAreaWidth * (imageInfo.WidthPercentage / 100d)) - padding.Left - padding.Right;
                }

                // Only shrinking happens, with the aspect ratio kept. A 150x100 image in the
                // 94-pixel area becomes 94 wide and (int)(100*94/150f) = 62 high; an image
                // narrower than the area keeps its size.
                if (drawWidth > contentAreaWidth)
                {
                    drawHeight = (int)(resizedImage.Height * ((float)contentAreaWidth / resizedImage.Width));
                    drawWidth = contentAreaWidth;
                }

                int drawX = rec.X;
                // The image is always centred vertically, even for the Top alignments. A 62-pixel
                // image in an 80-pixel cell starts at rec.Y+9.
                int drawY = rec.Y + (rec.Height - drawHeight) / 2;

                // Only TopCenter and TopRight change the horizontal position. Every other
                // alignment draws 2 pixels in from the left, and TopRight leaves a 2-pixel gap at
                // the right.
                switch (e.CellStyle.Alignment)
                {
                    case DataGridViewContentAlignment.TopCenter:
                        drawX = rec.X + (rec.Width - drawWidth) / 2;
                        break;
                    case DataGridViewContentAlignment.TopRight:
                        drawX = rec.Right - drawWidth - 2;
                        break;
                    default: // left (any other values fall back to left)
                        drawX = rec.X + 2;
                        break;
                }
                    Rectangle destRect = new Rectangle(drawX, drawY, drawWidth, drawHeight);
                e.Graphics.DrawImage(resizedImage, destRect);
                // The image was loaded just for this paint, so it is disposed at once; each paint
                // loads a new one.
                resizedImage.Dispose();
            }
            else
            {
                // An image cell whose value is not an Image falls back to the standard paint of
                // the requested parts.
                e.Paint(e.CellBounds, parts);
            }
        }

        #endregion



        #region Selection/Focus Handling

        /// <summary>
        /// Grid double-clicks reach this override through GridElement_DoubleClick. The screen
        /// cursor position is converted to grid coordinates and hit-tested. Column or row headers
        /// open the table dialog, and anything else, the top-left corner included, opens the cell
        /// dialog. OnChange follows either dialog.
        /// </summary>
        protected override void OnDoubleClick(System.EventArgs e)
        {
            base.OnDoubleClick(e);
            Point mouseLocation = GridElement.PointToClient(Cursor.Position);
            var hitTest = GridElement.HitTest(mouseLocation.X, mouseLocation.Y);
            if (hitTest.Type == DataGridViewHitTestType.ColumnHeader || hitTest.Type == DataGridViewHitTestType.RowHeader)
            {
                using (var f = new AddEditTableElementDialog(this)) f.ShowDialog(this);
            }
            else
            {
                using (var f = new EditTableCellElementDialog(this)) f.ShowDialog(this);
            }
            OnChange();
        }
        /// <summary>
        /// Expects a valid column index; the column header handler returns early on a negative one.
        /// The header colour is set by hand here and restored later by ResetColumnHeaderStyles.
        /// </summary>
        private void SelectEntireColumn(int columnIndex)
        {
            foreach (DataGridViewRow row in GridElement.Rows)
            {
                // Skip invisible rows if needed (e.g., when filtering/paging)
                if (row.IsNewRow || !row.Visible) continue;
                // Hidden rows and the new-row placeholder stay unselected, so the selection covers
                // only rows the user can see.
                row.Cells[columnIndex].Selected = true;
            }
            
            //All cells in the column will automatically be color changed to the selection background.
            //So, the header cell should only be color changed to the selection background if the SelectionMode is not ColumnHeaderSelect
            if (GridElement.SelectionMode != DataGridViewSelectionMode.ColumnHeaderSelect)
            {
                GridElement.Columns[columnIndex].HeaderCell.Style.BackColor = GridElement.ColumnHeadersDefaultCellStyle.SelectionBackColor;
            }
        }
        /// <summary>
        /// An index out of range, a hidden row or the new-row placeholder leaves the selection
        /// unchanged.
        /// </summary>
        private void SelectEntireRow(int rowIndex)
        {
            if (rowIndex < 0 || rowIndex >= GridElement.Rows.Count) return;

            var row = GridElement.Rows[rowIndex];
            //Skip invisible rows. This could happen when filtering/paging
            if (row.IsNewRow || !row.Visible) return;
            foreach (DataGridViewCell cell in row.Cells)
            {
                //Do not select a cell if it's not visible...
                //This could happen if you change the visibility of the column but not change the column size (width).
                if (!cell.Visible) continue; 
                cell.Selected = true;
            }
            //All cells in the row will automatically be color changed to the selection background.
            //So, the header cell should only be color changed to the selection background if the SelectionMode is not RowHeaderSelect
            if (GridElement.SelectionMode != DataGridViewSelectionMode.RowHeaderSelect)
            {
                // This manual header colour stays until ResetRowHeaderStyles runs on the next
                // selection change or loss of focus.
                row.HeaderCell.Style.BackColor = GridElement.RowHeadersDefaultCellStyle.SelectionBackColor;
            }
        }
        /// <summary>
        /// Returns every row header to the default row-header colour, undoing SelectEntireRow's
        /// highlight.
        /// </summary>
        private void ResetRowHeaderStyles()
        {
            foreach (DataGridViewRow row in GridElement.Rows)
            {
                row.HeaderCell.Style.BackColor = GridElement.RowHeadersDefaultCellStyle.BackColor; ;
            }
        }
        /// <summary>
        /// A non-empty QWColor stored in a column header style's Tag wins over the default header
        /// colour. This keeps a header's own colour when a selection highlight is removed.
        /// </summary>
        private void ResetColumnHeaderStyles()
        {
            foreach (DataGridViewColumn col in GridElement.Columns)
            {
                Color color;
                if (col.HeaderCell.Style.Tag is QWColor qwColor && !qwColor.IsEmpty)
                {
                    color = qwColor.ToColor();
                }
                else
                {
                    color = GridElement.ColumnHeadersDefaultCellStyle.BackColor;
                }
                col.HeaderCell.Style.BackColor = color;
            }
        }
        /// <summary>
        /// The three handlers are detached because changing header styles raises style events and
        /// may raise selection events that would call back here. The finally block reattaches them
        /// even if a reset throws.
        /// </summary>
        private void ResetAllHeadersAndSelectionStatus()
        {
            //Temporarily disable events (otherwise this invokes/re-invokes itself):
            GridElement.CellStyleChanged -= GridElement_CellStyleChanged;
            GridElement.CellStyleContentChanged -= GridElement_CellStyleContentChanged;
            GridElement.SelectionChanged -= GridElement_SelectionChanged;
            try
            {
                ResetRowHeaderStyles();
                ResetColumnHeaderStyles();
                // Both flags are set false separately, because setting one false leaves the other
                // unchanged.
                FullColumnSelected = false;
                FullRowSelected = false;
            }
            finally
            {
                //Reset events:
                GridElement.CellStyleChanged += GridElement_CellStyleChanged;
                GridElement.CellStyleContentChanged += GridElement_CellStyleContentChanged;
                GridElement.SelectionChanged += GridElement_SelectionChanged;
            }
        }
        /// <summary>
        /// When GetRectangularSelectionBounds returns null, the selection collapses to the current
        /// cell; any other result leaves the selection as it is.
        /// </summary>
        private void EnsureRectangularSelectionOnly()
        {
            if (GridElement.GetRectangularSelectionBounds() == null)
            {
                EnsureOnlyCurrentCellSelected();
                return;
            }
        }
        /// <summary>
        /// SelectionChanged is detached while a single cell is enforced, so the change does not
        /// loop back into the reset logic. With no current cell the selection is simply cleared,
        /// and that clear still reaches GridElement_SelectionChanged.
        /// </summary>
        private void EnsureOnlyCurrentCellSelected()
        {
            if (GridElement.CurrentCell != null)
            {
                GridElement.SelectionChanged -= GridElement_SelectionChanged;
                try
                {
                    GridElement.EnforceSingleCellSelection(GridElement.CurrentCell.RowIndex, GridElement.CurrentCell.ColumnIndex);
                }
                finally
                {

                    GridElement.SelectionChanged += GridElement_SelectionChanged;
                }
            }
            else
            {
                GridElement.ClearSelection();
            }
        }
        /// <summary>
        /// Lets callers change the selection in bulk without the handler resetting flags and
        /// headers after each step. Pair it with StartListeningToSelectionChange.
        /// </summary>
        public void StopListeningToSelectionChange()
        {
            GridElement.SelectionChanged -= GridElement_SelectionChanged;
        }
        /// <summary>
        /// After reattaching, the rectangular rule runs at once, so a non-rectangular selection
        /// made while detached collapses to the current cell.
        /// </summary>
        public void StartListeningToSelectionChange()
        {
            GridElement.SelectionChanged += GridElement_SelectionChanged;
            EnsureRectangularSelectionOnly();
        }
        #endregion


        #region GridElement Event handling
        /// <summary>
        /// Stores the cell under the pointer in grid coordinates, replacing any cell captured on
        /// Enter. GetCellAt may yield null off the cells; the deferred callback then uses the first
        /// displayed cell.
        /// </summary>
        private void GridElement_MouseDown(object sender, MouseEventArgs e)
        {
            _mouseCellOnClickEvent = GridElement.GetCellAt(e.Location);
        }
        private void GridElement_Enter(object sender, System.EventArgs e)
        {
            HandleGridElementFocus();
        }
        private void GridElement_MouseUp(object sender, MouseEventArgs e)
        {
            HandleMouseTriggeredFocus();
        }
        /// <summary>
        /// When the toolbar adapter holds focus, the selection and header highlights are kept as
        /// they are. Otherwise both flags and headers are reset and the selection shrinks to the
        /// current cell.
        /// </summary>
        private void GridElement_LostFocus(object sender, System.EventArgs e)
        {
            if (_gridToolbarAdapter.HasFocus())
                return;
                
            ResetAllHeadersAndSelectionStatus();
            EnsureOnlyCurrentCellSelected();
        }
        /// <summary>
        /// Any selection change made while this handler is attached clears both full-line flags. So
        /// Delete removes a row or column only if nothing changed the selection after the header
        /// click. The header click handlers detach it for that reason.
        /// </summary>
        private void GridElement_SelectionChanged(object sender, System.EventArgs e)
        {
            ResetAllHeadersAndSelectionStatus();
            EnsureRectangularSelectionOnly();
        }
        private void GridElement_RowHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A negative index is ignored.
            if (e.RowIndex < 0) return;

            //Temporarily disable events (otherwise this invokes/re-invokes itself):
            GridElement.CellStyleChanged -= GridElement_CellStyleChanged;
            GridElement.CellStyleContentChanged -= GridElement_CellStyleContentChanged;
            GridElement.SelectionChanged -= GridElement_SelectionChanged;
            try
            {
                GridElement.ClearSelection();
                ResetRowHeaderStyles();
                ResetColumnHeaderStyles();
                var selectedRow = GridElement.Rows[e.RowIndex];
                // A current cell already in this row is kept, so its column is preserved;
                // otherwise the current cell moves to the row's first visible column. With no
                // visible columns the current cell stays where it was.
                if(GridElement.CurrentCell == null || GridElement.CurrentCell.RowIndex != e.RowIndex)
                {
                    int indexOfFirstVisibleColumn = GetFirstVisibleColumnIndex();
                    if(indexOfFirstVisibleColumn >= 0)
                    {
                        GridElement.CurrentCell = GridElement.Rows[e.RowIndex].Cells[indexOfFirstVisibleColumn];
                    }
                }
                // The row is selected and the flag set while SelectionChanged is still detached,
                // so the handler cannot clear the flag straight away.
                SelectEntireRow(e.RowIndex);
                FullRowSelected = true;
            }
            finally
            {
                //Reset events:
                GridElement.CellStyleChanged += GridElement_CellStyleChanged;
                GridElement.CellStyleContentChanged += GridElement_CellStyleContentChanged;
                GridElement.SelectionChanged += GridElement_SelectionChanged;
            }
        }
        private void GridElement_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A negative column index is ignored.
            if (e.ColumnIndex < 0) return;
            //Temporarily disable events (otherwise this invokes/re-invokes itself):
            GridElement.CellStyleChanged -= GridElement_CellStyleChanged;
            GridElement.CellStyleContentChanged -= GridElement_CellStyleContentChanged;
            GridElement.SelectionChanged -= GridElement_SelectionChanged;
            try
            {
                GridElement.ClearSelection();
                ResetColumnHeaderStyles();
                ResetRowHeaderStyles();
                var selectedColumn = GridElement.Columns[e.ColumnIndex];
                
                // Mirrors the row case: a current cell in this column is kept, otherwise it moves
                // to the first visible real row. A grid with no such row leaves the current cell
                // unchanged.
                if (GridElement.CurrentCell == null || GridElement.CurrentCell.ColumnIndex != e.ColumnIndex)
                {
                    int indexOfFirstVisibleRow = GetFirstVisibleRowIndex();
                    if (indexOfFirstVisibleRow >= 0)
                    {
                        GridElement.CurrentCell = GridElement.Rows[indexOfFirstVisibleRow].Cells[e.ColumnIndex];
                    }
                }

                SelectEntireColumn(e.ColumnIndex);
                FullColumnSelected = true;
            }
            finally
            {
                //Reset events:
                GridElement.CellStyleChanged += GridElement_CellStyleChanged;
                GridElement.CellStyleContentChanged += GridElement_CellStyleContentChanged;
                GridElement.SelectionChanged += GridElement_SelectionChanged;
            }


        }
        /// <summary>
        /// Raises the grid's pointer events as this control's own events, so the base element
        /// reacts when the pointer is over the table.
        /// </summary>
        private void GridElement_MouseEnter(object sender, EventArgs e)
        {
            base.OnMouseEnter(e);
        }

        private void GridElement_MouseLeave(object sender, EventArgs e)
        {
            base.OnMouseLeave(e);
        }

        private void GridElement_Click(object sender, EventArgs e)
        {
            base.OnClick(e);
        }

        /// <summary>
        /// Calls the overridden OnDoubleClick rather than the base one, so a double-click in the
        /// grid opens an edit dialog as well as raising the event.
        /// </summary>
        private void GridElement_DoubleClick(object sender, EventArgs e)
        {
            OnDoubleClick(e);
        }

        /// <summary>
        /// Value and style changes in any cell are reported as a change of the GridElement
        /// property.
        /// </summary>
        private void GridElement_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            base.OnPropertyChanged(nameof(GridElement));
        }

        private void GridElement_CellStyleChanged(object sender, DataGridViewCellEventArgs e)
        {
            base.OnPropertyChanged(nameof(GridElement));
        }

        private void GridElement_CellStyleContentChanged(object sender, DataGridViewCellStyleContentChangedEventArgs e)
        {
            base.OnPropertyChanged(nameof(GridElement));
        }

        /// <summary>
        /// Autosized rows change the grid's preferred height, so the control is resized to match.
        /// </summary>
        private void GridElement_RowHeightChanged(object sender, DataGridViewRowEventArgs e)
        {
            AdjustUserControlHeight();
        }

        /// <summary>
        /// A new width can rewrap rows and change column widths, so both the height and the cell
        /// images are recomputed.
        /// </summary>
        private void GridElement_ClientSizeChanged(object sender, EventArgs e)
        {
            AdjustUserControlHeight();
        }

        /// <summary>
        /// The row deletion is tried first, and the column one only when the row path does not
        /// apply. When either applies, the key is marked handled and its key press suppressed, even
        /// if the user cancelled in the prompt.
        /// </summary>
        private void GridElement_KeyDown(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Delete)
            {
                if (TryPerformDeleteCurrentRow() || TryPerformDeleteCurrentColumn())
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                }
            }
        }

        /// <summary>
        /// Any change to rows or columns alters the needed height and the table content, so the
        /// control is resized and the change is reported.
        /// </summary>
        private void GridElement_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            AdjustUserControlHeight();
            OnPropertyChanged(nameof(GridElement));
        }

        private void GridElement_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            AdjustUserControlHeight();
            OnPropertyChanged(nameof(GridElement));
        }

        private void GridElement_ColumnRemoved(object sender, DataGridViewColumnEventArgs e)
        {
            AdjustUserControlHeight();
            OnPropertyChanged(nameof(GridElement));
        }

        private void GridElement_ColumnAdded(object sender, DataGridViewColumnEventArgs e)
        {
            AdjustUserControlHeight();
            OnPropertyChanged(nameof(GridElement));
        }

        /// <summary>
        /// Header cells (negative indices) keep the grid's default painting. Every data cell is
        /// painted here and marked handled.
        /// </summary>
        private void GridElement_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;

            // Because the designer sets the selection back colour to the normal window colour, a
            // selected cell does not stand out by fill. It is shown only by this outline, and only
            // while the element is active.
            if (GridElement[e.ColumnIndex, e.RowIndex].Selected && IsActive)
            {
                // Border is left out of the parts so the outline drawn next takes its place.
                PaintCellContent(e, DataGridViewPaintParts.Background
          | DataGridViewPaintParts.ContentBackground
          | DataGridViewPaintParts.ContentForeground
          | DataGridViewPaintParts.ErrorIcon
          | DataGridViewPaintParts.Focus
          | DataGridViewPaintParts.SelectionBackground);
                // Compares cell objects by reference: the current cell gets CURRENT_CELL_COLOR and
                // other selected cells get SELECTED_CELL_COLOR.
                using (Pen selectionPen = GridElement.CurrentCell == GridElement[e.ColumnIndex, e.RowIndex]
                                         ? new Pen(CURRENT_CELL_COLOR, 2)
                                         : new Pen(SELECTED_CELL_COLOR, 2))
                {
                    Rectangle rect = e.CellBounds;
                    // Shrinks the rectangle by one pixel on each side, keeping most of the 2-pixel
                    // pen inside the cell bounds.
                    rect.Inflate(-1, -1);
                    e.Graphics.DrawRectangle(selectionPen, rect);
                }
            }
            else
            {
                PaintCellContent(e, DataGridViewPaintParts.All);
            }

            e.Handled = true;
        }

        #endregion

        #region Windows Designer Region
        /// <summary>
        /// Builds the grid inside ElementContainer. The grid is read-only, and users cannot add,
        /// delete or resize rows or columns directly; these changes go through code and dialogs.
        /// Columns fill the width and rows autosize to their cells. Header visual styles are off,
        /// which lets the header BackColor assignments in this class show.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            GridElement = new DataGridView();
            this.ElementContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)GridElement).BeginInit();
            this.SuspendLayout();
            // 
            // ElementContainer
            // 
            this.ElementContainer.Controls.Add(GridElement);
            this.ElementContainer.Size = new System.Drawing.Size(383, 55);
            // 
            // GridElement
            // 
            GridElement.AllowUserToAddRows = false;
            GridElement.AllowUserToDeleteRows = false;
            GridElement.AllowUserToResizeColumns = false;
            GridElement.AllowUserToResizeRows = false;
            GridElement.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            GridElement.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
            GridElement.BackgroundColor = Color.White;
            GridElement.BorderStyle = BorderStyle.None;
            GridElement.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = Color.Gainsboro;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
            GridElement.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            GridElement.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = SystemColors.Window;
            dataGridViewCellStyle2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle2.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Window;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.ControlText;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
            GridElement.DefaultCellStyle = dataGridViewCellStyle2;
            GridElement.Dock = DockStyle.Fill;
            GridElement.EnableHeadersVisualStyles = false;
            GridElement.Location = new Point(3, 3);
            GridElement.MultiSelect = false;
            GridElement.Name = "GridElement";
            GridElement.ReadOnly = true;
            GridElement.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            GridElement.RowHeadersWidth = 10;
            GridElement.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            GridElement.Size = new Size(377, 49);
            GridElement.TabIndex = 0;
            // 
            // TableDocumentElement
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Name = "TableDocumentElement";
            this.Size = new Size(383, 55);
            this.ElementContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)GridElement).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Disposed in Dispose when present.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Public field that the dialogs can reach through this element. It is created in
        /// InitializeComponent, and every grid handler in this class attaches to it.
        /// </summary>
        public DataGridView GridElement;
        #endregion
    }
}
