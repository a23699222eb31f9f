/*
 * Edits the properties of the current cell of a table element's grid, showing a text layout or an
 * image layout depending on the cell's type. Setting Element unhooks the old table and hooks the
 * new one: the grid's current-cell, row-removal and column-removal events, the element's Changed
 * event, and a TextPropertyHandler built over EditTextValue. Each of those events leads to
 * RefreshFromElement, which copies the cell's text, font, colors, alignment or image settings into
 * the controls. Control events go the other way and write directly into the current cell's Value,
 * its Style, or its TableCellImageInfo tag. While refresh code sets control values, it unhooks the
 * matching control handlers, so pushing cell state into a control neither writes it back nor
 * recurses.
 */
using Syncfusion.Windows.Forms.Tools;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTENOR.DocComposer.UI.Controls;
using PELTENOR.DocComposer.UI.Controls.PropertyHandlers;
using PELTENOR.Logging;
using PELTENOR.Shared;

namespace PELTENOR.DocComposer.UI
{
    public partial class TableCellProperties : UserControl
    {
        /// <summary>
        /// Shared by all instances; it records the exceptions caught by the grid, alignment and
        /// text handlers before each one shows its message box.
        /// </summary>
        private static readonly QWLogger _Logger = new QWLogger(typeof(TableCellProperties));

        /// <summary>
        /// Raised at the start of every SetFocus call, before any control is focused, so the host
        /// can bring this panel forward.
        /// </summary>
        public event EventHandler RequestFocus;

        /// <summary>
        /// Rebuilt each time the element is wired, because it is tied to that element's grid; it
        /// stays null while no element or grid is attached.
        /// </summary>
        private TextPropertyHandler _textHandler;
        /// <summary>
        /// Created once in the constructor around TextImagePath, and reused for every element.
        /// </summary>
        private readonly ImagePropertyHandler _imagePropertyHandler;
        /// <summary>
        /// Shows the import error from TextImagePath_Validating next to the path box; it is cleared
        /// at the start of each validation.
        /// </summary>
        private readonly ErrorProvider _errorProvider;
        /// <summary>
        /// The table whose grid's current cell is being edited; it is null until Element is first
        /// set.
        /// </summary>
        private TableDocumentElement _element;

        /// <summary>
        /// Builds the control and its image and error helpers; nothing is wired to a table until
        /// Element is set.
        /// </summary>
        public TableCellProperties()
        {
            // This call is required by the designer.
            InitializeComponent();

            // This must follow InitializeComponent, because TextImagePath is only created there.
            _imagePropertyHandler = new ImagePropertyHandler(TextImagePath);
            _errorProvider = new ErrorProvider();
        }

        /// <summary>
        /// Hidden from the designer's property grid, since it only has meaning at run time.
        /// </summary>
        [Browsable(false)]
        public TableDocumentElement Element
        {
            get { return _element; }
            // Rewiring happens only when a different element arrives, so the same table is never
            // subscribed twice, but the controls are refreshed on every assignment, including when
            // the same element is assigned again.
            set
            {
                if (_element != value)
                {
                    UnwireEvents();
                    _element = value;
                    WireEvents();
                }

                RefreshFromElement();
            }
        }

        #region Event wire/unwire

        /// <summary>
        /// Subscribes to the current _element and its grid; the element's Changed event is hooked
        /// even if the element has no grid.
        /// </summary>
        private void WireEvents()
        {
            // Any leftover handler is detached and disposed first, so calling this twice cannot
            // leave two handlers feeding the same text box.
            if (_textHandler != null)
            {
                _textHandler.AfterKeyPressedHandled -= KeyHandler_AfterKeyPressedHandled;
                _textHandler.AfterPaste -= KeyHandler_AfterPaste;
                _textHandler.BeforePaste -= KeyHandler_BeforePaste;
                _textHandler.AfterDelete -= KeyHandler_AfterDelete;
                _textHandler.Dispose();
                _textHandler = null;
            }

            // The text handler and the grid events need a grid; without one, only the element's
            // Changed event is hooked.
            if (_element?.GridElement != null)
            {
                _textHandler = new TextPropertyHandler(_element.GridElement, EditTextValue);
                _textHandler.AfterKeyPressedHandled += KeyHandler_AfterKeyPressedHandled;
                _textHandler.AfterPaste += KeyHandler_AfterPaste;
                _textHandler.BeforePaste += KeyHandler_BeforePaste;
                _textHandler.AfterDelete += KeyHandler_AfterDelete;

                // Drag and drop detection
                _element.GridElement.CurrentCellChanged += GridElement_CurrentCellChanged;
                _element.GridElement.RowsRemoved += GridElement_RowsRemoved;
                _element.GridElement.ColumnRemoved += GridElement_ColumnRemoved;
            }

            if (_element != null)
                _element.Changed += Element_Changed; // New element selected; update controls
        }

        /// <summary>
        /// Mirrors WireEvents for whatever _element currently holds, so it must run before _element
        /// is replaced.
        /// </summary>
        private void UnwireEvents()
        {
            if (_textHandler != null)
            {
                _textHandler.AfterKeyPressedHandled -= KeyHandler_AfterKeyPressedHandled;
                _textHandler.AfterPaste -= KeyHandler_AfterPaste;
                _textHandler.BeforePaste -= KeyHandler_BeforePaste;
                _textHandler.AfterDelete -= KeyHandler_AfterDelete;
                _textHandler.Dispose();
                _textHandler = null;
            }

            if (_element?.GridElement != null)
            {
                _element.GridElement.CurrentCellChanged -= GridElement_CurrentCellChanged;
                _element.GridElement.RowsRemoved -= GridElement_RowsRemoved;
                _element.GridElement.ColumnRemoved -= GridElement_ColumnRemoved;
            }

            if (_element != null)
                _element.Changed -= Element_Changed;
        }

        /// <summary>
        /// Unwiring here removes this control's handlers from the grid and the element, so those
        /// objects do not keep calling into a disposed control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                UnwireEvents();
                components?.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Event handlers
        /// <summary>
        /// Clears every selected cell, not only the current one: text cells with non-empty values
        /// are set to null, and image cells lose both their stored path and their image. Cells of
        /// other types, and image cells without a TableCellImageInfo tag, are left alone. The
        /// controls are refreshed only when the current cell itself was cleared.
        /// </summary>
        private void OnDeleteSelectedCellsContent()
        {
            foreach (DataGridViewCell selectedCell in _element.GridElement.SelectedCells)
            {
                var textCell = selectedCell as DataGridViewTextBoxCell;
                if (textCell != null)
                {
                    if (!string.IsNullOrEmpty(textCell.Value?.ToString()))
                    {
                        textCell.Value = null;

                        if (textCell == _element.GridElement.CurrentCell)
                            RefreshFromElement();
                    }
                }

                var imageCell = selectedCell as DataGridViewImageCell;
                if (imageCell != null)
                {
                    var imageInfo = imageCell.Tag as TableCellImageInfo;
                    if (imageInfo != null && !string.IsNullOrWhiteSpace(imageInfo.ImagePath))
                    {
                        imageInfo.ImagePath = string.Empty;
                        imageCell.Value = null;

                        if (imageCell == _element.GridElement.CurrentCell)
                            RefreshFromElement();
                    }
                }
            }
        }

        /// <summary>
        /// Raised by the text handler after a delete key press; it clears the contents of all
        /// selected cells.
        /// </summary>
        private void KeyHandler_AfterDelete(object sender, EventArgs e)
        {
            // Deleting content does not start treating
            // delete key pressed as cell cleanup symbol
            OnDeleteSelectedCellsContent();
        }

        /// <summary>
        /// Cancelling here makes the text handler skip the paste. A paste is allowed only when the
        /// current cell is a text cell.
        /// </summary>
        private void KeyHandler_BeforePaste(object sender, PasteEventArgs e)
        {
            // Stop listening to selection changes... otherwise we will lose formatting

            // Do not handle paste if nothing is selected
            if (_element?.GridElement?.CurrentCell == null)
            {
                e.Cancel = true;
                return;
            }

            // Only paste text
            if (!(_element.GridElement.CurrentCell is DataGridViewTextBoxCell))
            {
                e.Cancel = true;
                return;
            }

            _element.StopListeningToSelectionChange();
        }

        /// <summary>
        /// Selection listening is restarted only for pastes that BeforePaste allowed, which keeps
        /// every stop paired with exactly one start.
        /// </summary>
        private void KeyHandler_AfterPaste(object sender, PasteEventArgs e)
        {
            if (e.Cancel)
                return;

            _element.StartListeningToSelectionChange();
            RefreshFromElement();
        }

        /// <summary>
        /// After the text handler processes a key, focus is sent back to the host and the editor.
        /// </summary>
        private void KeyHandler_AfterKeyPressedHandled(object sender, EventArgs e)
        {
            SetFocus();
        }

        /// <summary>
        /// Any change to the element re-reads the current cell and then focuses the editor.
        /// </summary>
        private void Element_Changed(object sender, EventArgs e)
        {
            RefreshFromElement();
            SetFocus();
        }

        /// <summary>
        /// The panel is refreshed only once the last column is gone. RefreshFromElement returns
        /// early when no current cell is left, so the controls keep their previous contents in that
        /// case.
        /// </summary>
        private void GridElement_ColumnRemoved(object sender, DataGridViewColumnEventArgs e)
        {
            try
            {
                if (_element.GridElement.Columns.Count == 0)
                    RefreshFromElement();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error removing column", nameof(GridElement_ColumnRemoved));
                MessageBox.Show("Error removing column." + Environment.NewLine + Environment.NewLine + ex.Message,
                    "Remove Column", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Like the column case, this acts only when the grid has no rows left; errors are logged
        /// and shown instead of being thrown back to the grid.
        /// </summary>
        private void GridElement_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            try
            {
                if (_element.GridElement.Rows.Count == 0)
                    RefreshFromElement();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error removing rows", nameof(GridElement_RowsRemoved));
                MessageBox.Show("Error removing rows." + Environment.NewLine + Environment.NewLine + ex.Message,
                    "Remove Rows", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Fires whenever the grid's current cell moves, which is what keeps this panel in step
        /// with the selected cell.
        /// </summary>
        private void GridElement_CurrentCellChanged(object sender, EventArgs e)
        {
            try
            {
                RefreshFromElement();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error changing current cell", nameof(GridElement_CurrentCellChanged));
                MessageBox.Show("Error changing current cell." + Environment.NewLine + Environment.NewLine + ex.Message,
                    "Current Cell", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion

        #region Other functions

        /// <summary>
        /// With cellTabOnly true, only RequestFocus is raised. Otherwise the visible editor gets
        /// focus: EditTextValue in text mode, TextImagePath in image mode. The caret is placed
        /// after the last character and scrolled into view.
        /// </summary>
        public void SetFocus(bool cellTabOnly = false)
        {
            // Tabs from document table list properties
            RequestFocus?.Invoke(this, EventArgs.Empty);
            
            if(cellTabOnly)
                return;

            this.SafeInvoke(() =>
            {
                // PanelTextControls is visible exactly when RefreshFromElement chose the text
                // layout, so it tells which editor is showing.
                var currentControl = PanelTextControls.Visible ? EditTextValue : TextImagePath;
                // A hidden or disabled control cannot take focus, so the method stops quietly
                // instead.
                if (!currentControl.CanFocus)
                    return;

                currentControl.Focus();
                currentControl.Select(currentControl.Text.Length, 0);
                currentControl.ScrollToCaret();
            }, forceInvoke: true);
        }

        /// <summary>
        /// Any cell that is not a DataGridViewImageCell gets the text layout. The selector index
        /// matches the designer's segment order, where 0 is Text and 1 is Image, so the selector
        /// agrees with the panels that are shown.
        /// </summary>
        private void RefreshFromElement()
        {
            if (_element?.GridElement == null)
                return;

            var cell = _element.GridElement.CurrentCell;
            if (cell == null)
                return;

            if (cell is DataGridViewImageCell)
            {
                TableCellTextImageSelector.SelectedIndex = 1;
                PanelTextControls.Visible = false;
                PanelTextValue.Visible = false;
                PanelImageControls.Visible = true;
                PanelPreview.Visible = true;
                RefreshImageControls();
            }
            else
            {
                TableCellTextImageSelector.SelectedIndex = 0;
                PanelTextControls.Visible = true;
                PanelTextValue.Visible = true;
                PanelImageControls.Visible = false;
                PanelPreview.Visible = false;
                RefreshTextControls();
            }
        }

        /// <summary>
        /// Returns null when there is no current cell, or when its Tag is not a TableCellImageInfo.
        /// </summary>
        private TableCellImageInfo GetImageInfoFromCurrentCell()
        {
            if (_element.GridElement.CurrentCell == null)
                return null;

            return _element.GridElement.CurrentCell.Tag as TableCellImageInfo;
        }


        /// <summary>
        /// Loads the stored width and path into the controls. For example, a new image cell with no
        /// tag gets a record with 100 percent, which is stored on the cell before
        /// NumericPercentWidth is set, so the ValueChanged handler finds equal values and does not
        /// reload anything.
        /// </summary>
        private void RefreshImageControls()
        {
            var tableImageInfo = GetImageInfoFromCurrentCell();

            // Creating an empty image cell so the tag is invalid until an image is actually loaded
            if (tableImageInfo == null)
            {
                tableImageInfo = new TableCellImageInfo {WidthPercentage = 100};
                _element.GridElement.CurrentCell.Tag = tableImageInfo;
            }

            NumericPercentWidth.Value = tableImageInfo.WidthPercentage;
            TextImagePath.Text = tableImageInfo.ImagePath;
            
            RefreshAlignmentControls();
            RefreshPreviewImage();
        }

        /// <summary>
        /// Clears the preview when the handler returns no path or the file is missing; otherwise
        /// the PictureBox loads the image from the path through ImageLocation.
        /// </summary>
        private void RefreshPreviewImage()
        {
            // This takes no arguments; the handler was built around TextImagePath in the
            // constructor.
            var absoluteImagePath = _imagePropertyHandler.GetAbsoluteImagePath();
            if (string.IsNullOrEmpty(absoluteImagePath) || !File.Exists(absoluteImagePath))
                ImagePreview.Image = null;
            else
                ImagePreview.ImageLocation = absoluteImagePath;
        }

        /// <summary>
        /// Checks exactly one of the three buttons for the cell's type when its alignment is
        /// TopLeft, TopCenter or TopRight. Any other alignment leaves all three unchecked and
        /// aligns the text editor to the left.
        /// </summary>
        private void RefreshAlignmentControls()
        {
            var cell = _element.GridElement.CurrentCell;
            if (cell == null)
                return;

            // Disable events so we don't get caught in a loop while updating the radio buttons
            CheckAlignCenter.CheckedChanged -= CheckAlignCenter_CheckedChanged;
            CheckAlignLeft.CheckedChanged -= CheckAlignLeft_CheckedChanged;
            CheckAlignRight.CheckedChanged -= CheckAlignRight_CheckedChanged;
            CheckImageAlignCenter.CheckedChanged -= CheckImageAlignCenter_CheckedChanged;
            CheckImageAlignLeft.CheckedChanged -= CheckImageAlignLeft_CheckedChanged;
            CheckImageAlignRight.CheckedChanged -= CheckImageAlignRight_CheckedChanged;

            // Text and image cells each have their own trio of buttons; only the trio for the
            // current cell's type is changed.
            bool isTextCell = cell is DataGridViewTextBoxCell;
            CheckBox checkLeft = isTextCell ? CheckAlignLeft : CheckImageAlignLeft;
            CheckBox checkCenter = isTextCell ? CheckAlignCenter : CheckImageAlignCenter;
            CheckBox checkRight = isTextCell ? CheckAlignRight : CheckImageAlignRight;

            try
            {
                // All three are cleared first, so that at most one can be checked when the switch
                // finishes.
                checkLeft.Checked = false;
                checkRight.Checked = false;
                checkCenter.Checked = false;

                var horzAlignment = HorizontalAlignment.Left;

                switch (cell.Style.Alignment)
                {
                    case DataGridViewContentAlignment.TopLeft:
                        horzAlignment = HorizontalAlignment.Left;
                        checkLeft.Checked = true;
                        break;
                    case DataGridViewContentAlignment.TopCenter:
                        horzAlignment = HorizontalAlignment.Center;
                        checkCenter.Checked = true;
                        break;
                    case DataGridViewContentAlignment.TopRight:
                        horzAlignment = HorizontalAlignment.Right;
                        checkRight.Checked = true;
                        break;
                }

                // For text cells, the editor itself also follows the cell's alignment, so the
                // typed text lines up the way it will appear in the cell.
                if (isTextCell)
                    EditTextValue.TextAlign = horzAlignment;
            }
            finally
            {
                // Re-enable events...
                CheckAlignLeft.CheckedChanged += CheckAlignLeft_CheckedChanged;
                CheckAlignCenter.CheckedChanged += CheckAlignCenter_CheckedChanged;
                CheckAlignRight.CheckedChanged += CheckAlignRight_CheckedChanged;
                CheckImageAlignLeft.CheckedChanged += CheckImageAlignLeft_CheckedChanged;
                CheckImageAlignCenter.CheckedChanged += CheckImageAlignCenter_CheckedChanged;
                CheckImageAlignRight.CheckedChanged += CheckImageAlignRight_CheckedChanged;
            }
        }

        /// <summary>
        /// Does nothing for non-text cells. Otherwise it copies the value and then refreshes the
        /// font, alignment and colors, in that order.
        /// </summary>
        private void RefreshTextControls()
        {
            var element = _element;
            var cell = element?.GridElement?.CurrentCell;
            
            if (element?.GridElement?.CurrentCell == null)
                return;

            if (!(cell is DataGridViewTextBoxCell))
                return;

            // A null cell value shows as an empty editor.
            EditTextValue.Text = cell?.Value?.ToString();
            RefreshFont();
            RefreshAlignmentControls();
            RefreshColorControls();
        }

        /// <summary>
        /// Copies the cell's colors onto both the color buttons and the editor, so the editor
        /// previews the cell's look and the buttons give the color dialogs their starting colors.
        /// </summary>
        private void RefreshColorControls()
        {
            if (_element?.GridElement?.CurrentCell == null)
                return;

            var style = _element.GridElement.CurrentCell.Style;

            // Using .Empty because otherwise both the foreground and background colors would be blackbecause that is the initial value they are set to in the
            // DataGridViewCellStyle object.   This way, if there is no color set for the cell...we can display something that is more natural
            // to the user.
            BtnTextColor.ForeColor = style.ForeColor == Color.Empty ? Color.Black : style.ForeColor;
            BtnBackColor.BackColor = style.BackColor == Color.Empty ? Color.White : style.BackColor;

            EditTextValue.ForeColor = BtnTextColor.ForeColor;
            EditTextValue.BackColor = BtnBackColor.BackColor;
        }

        /// <summary>
        /// The font goes from the cell to the selector and the editor. The selector's handler is
        /// unhooked meanwhile, because that handler writes the font back to the cell and calls
        /// RefreshFont again.
        /// </summary>
        private void RefreshFont()
        {
            if (_element?.GridElement?.CurrentCell == null)
                return;

            var style = _element.GridElement.CurrentCell.Style;

            CtrlFontSelector.SelectedFontChanged -= CtrlFontSelector_SelectedFontChanged;
            CtrlFontSelector.SelectedFont = style.Font;
            CtrlFontSelector.SelectedFontChanged += CtrlFontSelector_SelectedFontChanged;

            EditTextValue.Font = style.Font;

            // Runs after the font change so the editor re-renders its text in the new font.
            ForceRefreshTextElement();
        }

        /// <summary>
        /// TextChanged is unhooked for the round trip, so the temporary trailing space never
        /// reaches the cell value and the edit is never saved.
        /// </summary>
        private void ForceRefreshTextElement()
        {
            if (_element?.GridElement == null)
                return;

            EditTextValue.TextChanged -= EditTextValue_TextChanged;
            try
            {
                var text = EditTextValue.Text;

                // Force refresh by adding a space to the end of the content
                EditTextValue.Text = text + " ";

                EditTextValue.Text = text;
            }
            finally
            {
                EditTextValue.TextChanged += EditTextValue_TextChanged;
            }
        }

        /// <summary>
        /// Writes the alignment to the current cell's own Style, then resyncs the buttons. Errors
        /// are logged and shown rather than thrown.
        /// </summary>
        private void AlignCurrentCell(DataGridViewContentAlignment alignment)
        {
            try
            {
                if (_element?.GridElement?.CurrentCell == null)
                    return;

                _element.GridElement.CurrentCell.Style.Alignment = alignment;
                RefreshAlignmentControls();
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error aligning {alignment}", nameof(AlignCurrentCell), alignment.ToString());

                MessageBox.Show(
                    $"Error aligning {alignment}." + Environment.NewLine + Environment.NewLine + ex.Message,
                    "Align", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Makes the next cell current and selected, then gives the grid focus. If the next cell is
        /// the same as the current one, for example in a one-row, one-column grid, only the focus
        /// moves.
        /// </summary>
        private void MoveToNextCell()
        {
            var nextCell = GetNextSelectableCell();
            if (nextCell != _element.GridElement.CurrentCell)
            {
                _element.GridElement.CurrentCell = nextCell;
                _element.GridElement.CurrentCell.Selected = true;
            }

            _element.GridElement.Focus();
        }

        /// <summary>
        /// Walks visible columns in display order and wraps at the edges. For example, with display
        /// order Index 2, 0, 1 and the current cell in column 1 of row 3 of a 4-row grid, the
        /// position is 2 and (2 + 1) % 3 = 0, so the next cell is column 2 of row (3 + 1) % 4 = 0.
        /// </summary>
        private DataGridViewCell GetNextSelectableCell()
        {
            var dataGrid = _element.GridElement;
            var currentCell = dataGrid.CurrentCell;

            // An empty grid or a missing current cell gives back the current cell, so the caller
            // makes no move.
            if (dataGrid.RowCount == 0 || dataGrid.ColumnCount == 0 || currentCell == null)
                return (currentCell);

            // We are using DisplayIndex here instead of Index to 
            // iterate through columns in the order they are *displayed*... not 
            // in the order they are created...and possibly reordered by the user (Jira 351)
            var columns =
                from DataGridViewColumn c in dataGrid.Columns
                where c.Visible
                orderby c.DisplayIndex
                select c;

            // No entries to return
            if (!columns.Any())
                return currentCell;

            // Find the current index;  Because I'm sorting by a property in
            // a child column object, I need to determine the index of the
            // property now so I can use it later for comparison purposes.
            var columnIndex = columns.ToList().FindIndex(c => c.Index == currentCell.ColumnIndex);
            // If the current column is hidden, it is not in the list, so the walk starts from the
            // first displayed column.
            if (columnIndex < 0)
                columnIndex = 0;

            // On to next
            var nextColumnIndex = (columnIndex + 1) % columns.Count();
            var nextColumn = columns.ElementAt(nextColumnIndex);
            var nextColumnExactIndex = nextColumn.Index;

            // The row advances only when the column position wraps back to 0, and the modulo
            // returns from the last row to row 0.
            var nextRowIndex = nextColumnIndex == 0
                ? (currentCell.RowIndex + 1) % dataGrid.RowCount
                : currentCell.RowIndex;

            return dataGrid.Rows[nextRowIndex].Cells[nextColumnExactIndex];
        }

        /// <summary>
        /// The user is asked before a cell of one type replaces a cell of another type; same-type
        /// requests and null cells are ignored.
        /// </summary>
        private void ReplaceCurrentCellIfNotSameType(DataGridViewCell newCell)
        {
            var oldCell = _element.GridElement.CurrentCell;
            if (oldCell == null || newCell == null)
                return;

            if (oldCell.GetType() == newCell.GetType())
                return;

            var result = MessageBox.Show(this,
                "Changing the cell type will lose any existing value. Do you want to continue?", "Change Cell Type",
                MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            if (result != DialogResult.Yes)
            {
                // Putting the selector back to the old cell's type is done with its handler
                // unhooked, so the change does not start another replacement and a second prompt.
                TableCellTextImageSelector.SelectedIndexChanged -= TableCellTextImageSelector_SelectedIndexChanged;
                TableCellTextImageSelector.SelectedIndex = oldCell is DataGridViewImageCell ? 1 : 0;
                TableCellTextImageSelector.SelectedIndexChanged += TableCellTextImageSelector_SelectedIndexChanged;

                return;
            }

            // Replace the old cell with the new and make it the current cell
            var dataGridView = oldCell.DataGridView;
            var rowIndex = oldCell.RowIndex;
            var columnIndex = oldCell.ColumnIndex;

            // The new cell takes the old cell's row and column slot in the old cell's grid.
            dataGridView.Rows[rowIndex].Cells[columnIndex] = newCell;
        }
        #endregion

        #region Events from controls
        /// <summary>
        /// The handler unhooks itself so that writing the normalized text back into the box does
        /// not run it again. The cell value is written only when it actually differs.
        /// </summary>
        private void EditTextValue_TextChanged(object sender, EventArgs e)
        {
            EditTextValue.TextChanged -= EditTextValue_TextChanged;
            try
            {
                if (_element?.GridElement?.CurrentCell == null)
                    return;

                // Normalize line endings
                var normalizedText = EditTextValue.Text.NormalizeNewLines();
                if (EditTextValue.Text != normalizedText)
                    EditTextValue.Text = normalizedText;

                if (_element.GridElement.CurrentCell.Value?.ToString() != EditTextValue.Text)
                    _element.GridElement.CurrentCell.Value = EditTextValue.Text;
            }
            catch (Exception ex)
            {
                _Logger.LogError(ex, "[{name}], Error changing text value", nameof(EditTextValue_TextChanged));
                MessageBox.Show("Error changing text value." + Environment.NewLine + Environment.NewLine + ex.Message,
                    "Text Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                EditTextValue.TextChanged += EditTextValue_TextChanged;
            }
        }

        /// <summary>
        /// Marking Tab as an input key makes it reach KeyDown instead of moving focus to the next
        /// control on the form.
        /// </summary>
        private void EditTextValue_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Let's take control of the tab key... we want to move to the next cell in the grid list
            if (e.KeyCode == Keys.Tab)
                e.IsInputKey = true;
        }

        /// <summary>
        /// Tab is consumed here, so the text box never inserts a tab character; it moves through
        /// the grid's cells instead.
        /// </summary>
        private void EditTextValue_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Tab)
            {
                // Eat the key now.
                e.SuppressKeyPress = true;
                e.Handled = true;

                // Let grid know that it should handle it.
                MoveToNextCell();
            }
        }

        /// <summary>
        /// Each token button hands off to the text handler, which exists only while a grid is
        /// wired.
        /// </summary>
        private void BtnAddStatistic_Click(object sender, EventArgs e)
        {
            // When it has already focus, the click does not focus the text box
            _textHandler.AddStatisticToken();
        }

        private void BtnPrompt_Click(object sender, EventArgs e)
        {
            // When it has already focus, the click does not focus the text box
            _textHandler.AddPromptToken();
        }

        private void BtnValue_Click(object sender, EventArgs e)
        {
            // When it has already focus, the click does not focus the text box
            _textHandler.AddVariableValueToken();
        }

        private void BtnSystem_Click(object sender, EventArgs e)
        {
            // When it has already focus, the click does not focus the text box
            _textHandler.AddSystemToken();
        }

        private void BtnViewFilter_Click(object sender, EventArgs e)
        {
            // When it has already focus, the click does not focus the text box
            _textHandler.AddViewFilterValueToken();
        }

        /// <summary>
        /// The new font is stored on the current cell's Style, and RefreshFont then pushes it to
        /// the editor without re-entering this handler.
        /// </summary>
        private void CtrlFontSelector_SelectedFontChanged(object sender, EventArgs e)
        {
            _element.GridElement.CurrentCell.Style.Font = CtrlFontSelector.SelectedFont;
            RefreshFont();
        }

        /// <summary>
        /// The dialog starts from the button's color, which RefreshColorControls set to the cell's
        /// color, or to black when the cell has none.
        /// </summary>
        private void BtnTextColor_Click(object sender, EventArgs e)
        {
            if (_element?.GridElement?.CurrentCell == null)
                return;

            using (var dialog = new ColorPickerDialog())
            {
                dialog.SelectedColor = BtnTextColor.ForeColor;
                dialog.SetExtraTitleInfo("Foreground Color");

                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    BtnTextColor.ForeColor = dialog.SelectedColor;
                    EditTextValue.ForeColor = dialog.SelectedColor;
                    _element.GridElement.CurrentCell.Style.ForeColor = dialog.SelectedColor;

                    // Also set the selection forecolor.  If this is not set, then when the cell is
                    // selected, the data will appear in the default grid font color.
                    _element.GridElement.CurrentCell.Style.SelectionForeColor = dialog.SelectedColor;
                }
            }
        }

        /// <summary>
        /// The same flow as the text color, with white as the starting color when the cell has no
        /// back color set.
        /// </summary>
        private void BtnBackColor_Click(object sender, EventArgs e)
        {
            if (_element?.GridElement?.CurrentCell == null)
                return;

            using (var dialog = new ColorPickerDialog())
            {
                dialog.SelectedColor = BtnBackColor.BackColor;
                dialog.SetExtraTitleInfo("Background Color");

                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    BtnBackColor.BackColor = dialog.SelectedColor;
                    EditTextValue.BackColor = dialog.SelectedColor;
                    _element.GridElement.CurrentCell.Style.BackColor = dialog.SelectedColor;

                    // Also set the selection background color.  If this is not set, then when the cell is
                    // selected, it will appear in the default grid background color.
                    _element.GridElement.CurrentCell.Style.SelectionBackColor = dialog.SelectedColor;
                }
            }
        }

        /// <summary>
        /// The new cell gets a clone of the old style, so font, colors and alignment carry over
        /// without the two cells sharing one style object. Whether the replacement happens, or is
        /// declined, RefreshFromElement then matches the panels to whatever cell is current.
        /// </summary>
        private void TableCellTextImageSelector_SelectedIndexChanged(object sender, EventArgs e)
        {
            var cell = _element.GridElement.CurrentCell;
            if (cell == null)
                return;

            var cloneStyle = cell.Style.Clone();

            if (TableCellTextImageSelector.SelectedIndex == 0) // text
            {
                var textCell = new DataGridViewTextBoxCell
                {
                    Value = string.Empty,
                    Style = cloneStyle
                };

                // An empty-string NullValue makes a text cell with no value show as blank.
                textCell.Style.NullValue = string.Empty;

                ReplaceCurrentCellIfNotSameType(textCell);
            }
            else // image
            {
                var imageCell = new DataGridViewImageCell
                {
                    ImageLayout = DataGridViewImageCellLayout.Zoom,
                    Style = cloneStyle,
                    Tag = new TableCellImageInfo {ImagePath = string.Empty, WidthPercentage = 100}
                };

                // A null NullValue means an image cell with no image draws nothing.
                imageCell.Style.NullValue = null;

                ReplaceCurrentCellIfNotSameType(imageCell);
            }

            RefreshFromElement();
        }

        /// <summary>
        /// Each alignment button applies its alignment on both check and uncheck. Clicking the
        /// checked button therefore reapplies the same alignment, and the refresh checks it again,
        /// so the trio behaves like radio buttons.
        /// </summary>
        private void CheckImageAlignLeft_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopLeft);
        }

        private void CheckImageAlignCenter_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopCenter);
        }

        private void CheckImageAlignRight_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopRight);
        }

        private void CheckAlignLeft_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopLeft);
        }

        private void CheckAlignCenter_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopCenter);
        }

        private void CheckAlignRight_CheckedChanged(object sender, EventArgs e)
        {
            AlignCurrentCell(DataGridViewContentAlignment.TopRight);
        }

        /// <summary>
        /// The early return on equal values avoids a reload when refresh code sets the control to
        /// the stored width. A real change is stored on the tag and the image is reloaded at the
        /// new percentage of the column's width.
        /// </summary>
        private void NumericPercentWidth_ValueChanged(object sender, EventArgs e)
        {
            var cell = _element.GridElement.CurrentCell;
            if (cell == null)
                return;

            var tableImageInfo = cell.Tag as TableCellImageInfo;
            if (tableImageInfo == null)
                return;

            if (tableImageInfo.WidthPercentage == (int) NumericPercentWidth.Value)
                return;

            tableImageInfo.WidthPercentage = (int) NumericPercentWidth.Value;

            var qwImageHandler =
                new QWDocumentImageHandler(tableImageInfo.ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
            cell.Value = qwImageHandler.LoadImageNoLock(tableImageInfo.WidthPercentage, cell.OwningColumn.Width, 2);

            // Reload the image...
            _element.GridElement.Refresh();
        }

        /// <summary>
        /// Runs when the path box loses focus, and through ValidateChildren. The handler imports
        /// the chosen file; on failure the error is shown and the cell is left unchanged.
        /// </summary>
        private void TextImagePath_Validating(object sender, CancelEventArgs e)
        {
            _errorProvider.SetError(TextImagePath, string.Empty);

            var cell = _element?.GridElement.CurrentCell;
            if (cell == null)
                return;

            var tableImageInfo = cell.Tag as TableCellImageInfo;
            if (tableImageInfo == null)
                return;

            // On success, Message carries the path to store rather than a message, and that path
            // replaces whatever the user typed.
            var result = _imagePropertyHandler.EnsureImageImported();
            if (!result.Success)
            {
                _errorProvider.SetError(TextImagePath, result.Message);
                return;
            }

            // It doesn't matter what the image is... its file location within the local doc package needs to be canonical
            TextImagePath.Text = result.Message;

            tableImageInfo.ImagePath = TextImagePath.Text;

            RefreshPreviewImage();

            var qwImageHandler =
                new QWDocumentImageHandler(tableImageInfo.ImagePath, ComposerDialog.DocumentProperties.ApplicationFileName);
            // Clearing NullValue before the load keeps an empty image cell from drawing any
            // placeholder.
            cell.Style.NullValue = null;

            cell.Value = qwImageHandler.LoadImageNoLock(tableImageInfo.WidthPercentage, cell.OwningColumn.Width, 2);

            // Refresh..
            _element.GridElement.Refresh();
        }

        /// <summary>
        /// The dialog opens in the application file's folder. Path.GetDirectoryName returns null
        /// for a root path, in which case the root itself is used.
        /// </summary>
        private void BtnImage_Click(object sender, EventArgs e)
        {
            var dialog = new OpenFileDialog
            {
                Filter = "Image Files|*.jpg;*.jpeg;*.png;*.bmp;*.gif",
                Title = "Select an image",
                InitialDirectory =
                    Path.GetDirectoryName(ComposerDialog.DocumentProperties.ApplicationFileName) ??
                    Path.GetPathRoot(ComposerDialog.DocumentProperties.ApplicationFileName)
            };

            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                TextImagePath.Text = dialog.FileName;
                // Validating the children runs TextImagePath_Validating right away, so the picked
                // file is imported and shown without waiting for a focus change.
                ValidateChildren();
            }
        }
        #endregion
    }
}
