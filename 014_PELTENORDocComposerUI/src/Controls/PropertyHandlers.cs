using Newtonsoft.Json;
using PELTENOR.Logging;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace PELTENOR.DocComposer.UI.Controls
{
    /// <summary>
    /// Static container for the handlers, the shared paste event data and the JSON clipboard
    /// payloads.
    /// </summary>
    public static class PropertyHandlers
    {
        /// <summary>
        /// Binds a source control's keystrokes to a target text box. KeyDown runs before KeyPress,
        /// so any key that KeyDown marks with SuppressKeyPress never reaches the character append
        /// in SourceControl_KeyPress. This covers Return when the target is visible, Delete, and
        /// Ctrl+V, Ctrl+C and Ctrl+X.
        /// </summary>
        public class TextPropertyHandler : IDisposable
        {
            private readonly QWLogger _logger = new QWLogger(typeof(TextPropertyHandler));

            /// <summary>
            /// Raised after the user pressed Delete and the target text was cleared.
            /// </summary>
            public event EventHandler AfterDelete;

            /// <summary>
            /// Raised once a typed character has been appended to the target text box.
            /// </summary>
            public event EventHandler AfterKeyPressedHandled;

            /// <summary>
            /// Raised immediately before the grid/text-element paste is applied to the target.
            /// The host can set <see cref="PasteEventArgs.Cancel"/> to true to suppress the paste
            /// or update PasteContent/PasteStyles before the paste is performed.
            /// </summary>
            public event EventHandler<PasteEventArgs> BeforePaste;

            /// <summary>
            /// Raised after the grid/text-element paste, also when it was cancelled.
            /// </summary>
            public event EventHandler<PasteEventArgs> AfterPaste;
            /// <summary>
            /// Both controls are required, and a null one throws ArgumentNullException before any
            /// event is hooked; the fields are readonly, so the pair cannot be changed after
            /// construction.
            /// </summary>
            public TextPropertyHandler(Control sourceControl, TextBox targetPropertyTextBox)
            {
                _sourceControl = sourceControl ?? throw new ArgumentNullException(nameof(sourceControl));
                _targetPropertyTextBox = targetPropertyTextBox ?? throw new ArgumentNullException(nameof(targetPropertyTextBox));

                _sourceControl.KeyDown += SourceControl_KeyDown;
                _sourceControl.KeyPress += SourceControl_KeyPress;

                // Must run after both fields are assigned, because CreateCopyPasteHandler reads
                // the source control's type and the target text box.
                _copyPasteHandler = CreateCopyPasteHandler();
            }

            /// <summary>
            /// A DataGridView source gets copy/paste over its own cells. Any other source gets the
            /// text-element handler, which works on the target text box rather than on the source
            /// control.
            /// </summary>
            private ICopyPasteHandler CreateCopyPasteHandler()
            {
                if (_sourceControl is DataGridView gridControl)
                {
                    return new GridCopyPasteHandler(gridControl);
                }
                else
                {
                    return new TextElementCopyPasteHandler(_targetPropertyTextBox);
                }
            }

            /// <summary>
            /// Shows the statistic dialog owned by the target's top-level window, builds a token
            /// from the chosen abbreviation, variable name and custom property, and inserts it at
            /// the caret. Cancelling inserts nothing. Any exception from the dialog, the token
            /// builder or the insertion is logged and shown in a message box rather than
            /// propagated.
            /// </summary>
            public void AddStatisticToken()
            {
                try
                {
                    using AddStatisticDialog dialog = new AddStatisticDialog();
                    if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK) return;

                    string resultValue = DocumentTokens.CreateStatisticToken(
                        dialog.StatisticAbbreviation,
                        dialog.VariableName,
                        dialog.CustomProperty);

                    InsertText(resultValue);
                }
                catch (Exception exc)
                {
                    _logger.LogError(exc, "[{name}], Error adding statistic", nameof(AddStatisticToken));
                    MessageBox.Show("Error adding statistic." + Environment.NewLine +
                        Environment.NewLine + exc.Message, "Add Statistic", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }

            /// <summary>
            /// Same dialog, token and insert flow as AddStatisticToken, with the token built from
            /// the dialog's prompt text.
            /// </summary>
            public void AddPromptToken()
            {
                try
                {
                    using AddPromptDialog dialog = new AddPromptDialog();
                    if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK) return;
                    var resultValue = DocumentTokens.CreatePromptToken(dialog.Prompt);
                    InsertText(resultValue);
                }
                catch (Exception exc)
                {
                    _logger.LogError(exc, "[{name}], Error adding prompt", nameof(AddPromptToken));
                    MessageBox.Show("Error adding prompt." + Environment.NewLine +
                        Environment.NewLine + exc.Message, "Add Prompt", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }

            /// <summary>
            /// Same dialog, token and insert flow as AddStatisticToken, with the token built from
            /// the chosen variable name.
            /// </summary>
            public void AddVariableValueToken()
            {
                try
                {
                    using AddValueDialog dialog = new AddValueDialog();
                    if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK) return;
                    var resultValue = DocumentTokens.CreateVariableValueToken(dialog.VariableName);
                    InsertText(resultValue);
                }
                catch (Exception exc)
                {
                    _logger.LogError(exc, "[{name}], Error adding value", nameof(AddVariableValueToken));
                    MessageBox.Show("Error adding value." + Environment.NewLine +
                        Environment.NewLine + exc.Message, "Add Value", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }

            /// <summary>
            /// Same dialog, token and insert flow as AddStatisticToken, with the token built from
            /// the dialog's Value.
            /// </summary>
            public void AddSystemToken()
            {
                try
                {
                    using AddSystemValueDialog dialog = new AddSystemValueDialog();
                    if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK) return;
                    var resultValue = DocumentTokens.CreateSystemToken(dialog.Value);
                    InsertText(resultValue);
                }
                catch (Exception exc)
                {
                    _logger.LogError(exc, "[{name}], Error adding system value", nameof(AddSystemToken));
                    MessageBox.Show("Error adding system value." + Environment.NewLine +
                        Environment.NewLine + exc.Message, "Add System Value", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }

            /// <summary>
            /// Unlike the other token methods, this one checks HasFilters before showing the
            /// dialog. With no filters the user only gets an information message, and the dialog
            /// never opens.
            /// </summary>
            public void AddViewFilterValueToken()
            {
                try
                {
                    using AddViewFilterValueDialog dialog = new AddViewFilterValueDialog();
                    if (!dialog.HasFilters)
                    {
                        MessageBox.Show("No view filters are available to add.", "Add View Filter Value",
                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                    if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK) return;
                    // A negative FilterPosition after OK counts as no choice and inserts nothing;
                    // position 0 and above becomes the token's index.
                    if (dialog.FilterPosition < 0) return;
                    var resultValue = DocumentTokens.CreateViewFilterToken(dialog.FilterPosition);
                    InsertText(resultValue);
                }
                catch (Exception exc)
                {
                    _logger.LogError(exc, "[{name}], Error adding view filter value", nameof(AddViewFilterValueToken));
                    MessageBox.Show("Error adding view filter value." + Environment.NewLine +
                        Environment.NewLine + exc.Message, "Add View Filter Value", MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }

            /// <summary>
            /// Inserts at the caret without replacing selected text, then selects the inserted text
            /// and focuses the box. The caret is read before Text is reassigned, because assigning
            /// Text resets the caret. Example: Text "abcd" with the caret at 2 and text "{T}" gives
            /// "ab{T}cd", SelectionStart 2 and SelectionLength 3. A disposed target makes this a
            /// logged no-op.
            /// </summary>
            private void InsertText(string text)
            {
                if (_targetPropertyTextBox.IsDisposed)
                {
                    _logger.LogDebug("[{name}], Target control is disposed", nameof(InsertText));
                    return;
                }

                int insertPosition = _targetPropertyTextBox.SelectionStart;
                _targetPropertyTextBox.Text = _targetPropertyTextBox.Text.Insert(insertPosition, text);
                _targetPropertyTextBox.SelectionStart = insertPosition;
                _targetPropertyTextBox.SelectionLength = text.Length;
                _targetPropertyTextBox.Focus();
            }

            /// <summary>
            /// Mirrors each printable character typed in the source by appending it to the end of
            /// the target's text, not at its caret. It then marks the key handled so the source
            /// control does not process it. Control characters such as Backspace, Return or
            /// Ctrl+letter codes are ignored here.
            /// </summary>
            private void SourceControl_KeyPress(object sender, KeyPressEventArgs e)
            {
                if (_targetPropertyTextBox.IsDisposed)
                {
                    _logger.LogDebug("[{name}], Target control is disposed", nameof(SourceControl_KeyPress));
                    return;
                }

                if (char.IsControl(e.KeyChar)) return;

                _targetPropertyTextBox.Text += e.KeyChar.ToString();
                e.Handled = true;
                // Raised only after a character was actually appended.
                AfterKeyPressedHandled?.Invoke(this, EventArgs.Empty);
            }

            /// <summary>
            /// Handles keys in this order: it skips keys another handler already marked Handled,
            /// then handles Return, then Delete, and finally Ctrl shortcuts through
            /// HandleControlKey. Setting SuppressKeyPress stops the matching KeyPress, so these
            /// keys are not also appended as characters.
            /// </summary>
            private void SourceControl_KeyDown(object sender, KeyEventArgs e)
            {
                if (_targetPropertyTextBox.IsDisposed)
                {
                    _logger.LogDebug("[{name}], Target control is disposed", nameof(SourceControl_KeyDown));
                    return;
                }

                if (e.Handled)
                {
                    _logger.LogDebug("[{name}], KeyDown already handled, skipping. {keyCode}", nameof(SourceControl_KeyDown), e.KeyCode.ToString());
                    return;
                }

                // When the target is hidden, Return is left unhandled but still returns early, so
                // it never reaches HandleControlKey; its KeyPress carries a control character that
                // SourceControl_KeyPress ignores.
                if (e.KeyCode == Keys.Return)
                {
                    if (_targetPropertyTextBox.Visible)
                    {
                        e.SuppressKeyPress = true;
                        e.Handled = true;
                        // The line break is appended to the end of the text, not inserted at the
                        // caret.
                        _targetPropertyTextBox.Text += Environment.NewLine;
                    }
                    return;
                }

                // Delete is always consumed, even when the target is hidden, and AfterDelete fires
                // in both cases; only clearing the text depends on visibility.
                if (e.KeyCode == Keys.Delete)
                {
                    e.SuppressKeyPress = true;
                    e.Handled = true;
                    if (_targetPropertyTextBox.Visible)
                    {
                        _targetPropertyTextBox.Text = string.Empty;
                    }
                    AfterDelete?.Invoke(this, EventArgs.Empty);
                    return;
                }

                HandleControlKey(e);
            }

            /// <summary>
            /// Acts only on Ctrl combinations while the target is visible. Other keys return with
            /// the event untouched, so the source control processes them normally.
            /// </summary>
            private void HandleControlKey(KeyEventArgs e)
            {
                if (!_targetPropertyTextBox.Visible) return;

                if (e.Control)
                {
                    switch (e.KeyCode)
                    {
                        // Ctrl+W and Ctrl+Y leave the switch without setting Handled, so like keys
                        // in the default branch they still reach the source control.
                        case Keys.W:
                        case Keys.Y:
                            break;
                        case Keys.V:
                            e.SuppressKeyPress = true;
                            e.Handled = true;
                            // The whole target text is selected before each clipboard action. The
                            // text-element handler reads and writes the whole text anyway, while
                            // the grid handler acts on the grid's own cell selection.
                            _targetPropertyTextBox.SelectAll();

                            // Content is always pasted; holding Shift with Ctrl+V skips the styles.
                            var pasteArgs = new PasteEventArgs
                            {
                                PasteStyles = !e.Shift,
                                PasteContent = true,
                            };
                            // BeforePaste is raised before the try, so an exception from a
                            // subscriber skips both the paste and AfterPaste. The paste uses
                            // whatever Cancel, PasteContent and PasteStyles values remain after
                            // every subscriber has run.
                            BeforePaste?.Invoke(this, pasteArgs);
                            try
                            {
                                if (!pasteArgs.Cancel)
                                {
                                    _copyPasteHandler.Paste(pasteArgs.PasteContent, pasteArgs.PasteStyles);
                                }
                            }
                            finally
                            {
                                // AfterPaste is raised even if the paste was cancelled or failed.
                                AfterPaste?.Invoke(this, pasteArgs);
                            }
                            break;
                        case Keys.C:
                            e.SuppressKeyPress = true;
                            e.Handled = true;
                            _targetPropertyTextBox.SelectAll();
                            _copyPasteHandler.CopyWithStyle();
                            break;
                        // Cut copies first and then clears: the text handler empties the target
                        // box, and the grid handler empties the copied cells.
                        case Keys.X:
                            e.SuppressKeyPress = true;
                            e.Handled = true;
                            _targetPropertyTextBox.SelectAll();
                            _copyPasteHandler.CutWithStyle();
                            break;
                        // Undo always goes to the target text box, whatever the source control is.
                        // Handled is set but KeyPress is not suppressed; the Ctrl+Z character is a
                        // control character, which SourceControl_KeyPress ignores.
                        case Keys.Z:
                            e.Handled = true;
                            if (_targetPropertyTextBox.CanUndo)
                            {
                                _targetPropertyTextBox.Undo();
                            }
                            break;
                        default:
                            return;
                    }
                }
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            /// <summary>
            /// Removing both subscriptions stops the handler from reacting to the source's keys.
            /// The _disposed flag turns any later call into a no-op.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if (!_disposed)
                {
                    if (disposing)
                    {
                        _sourceControl.KeyDown -= SourceControl_KeyDown;
                        _sourceControl.KeyPress -= SourceControl_KeyPress;
                    }

                    _disposed = true;
                }
            }

            private bool _disposed;
            private readonly Control _sourceControl;
            private readonly TextBox _targetPropertyTextBox;
            /// <summary>
            /// Chosen once by CreateCopyPasteHandler and used for Ctrl+C, Ctrl+X and Ctrl+V.
            /// </summary>
            private readonly ICopyPasteHandler _copyPasteHandler;
        }

        /// <summary>
        /// Common contract for the grid and text-element clipboard handlers. Paste's two flags come
        /// from PasteEventArgs after BeforePaste subscribers have had their turn.
        /// </summary>
        internal interface ICopyPasteHandler
        {
            void CopyWithStyle();
            void CutWithStyle();
            void Paste(bool pasteContent, bool pasteStyles);
        }

        /// <summary>
        /// Cancellable/adjustable paste request raised by
        /// <see cref="PropertyHandlers.TextPropertyHandler"/> before/after a paste. A host
        /// inspects what the clipboard actually holds and can set <see cref="Cancel"/>, or
        /// override <see cref="PasteContent"/>/<see cref="PasteStyles"/>, during the
        /// <c>BeforePaste</c> event to adjust the paste.
        /// </summary>
        public sealed class PasteEventArgs : EventArgs
        {
            public bool Cancel { get; set; }
            public bool PasteStyles { get; set; }
            /// <summary>
            /// PasteContent defaults to true, while PasteStyles and Cancel default to false;
            /// TextPropertyHandler sets PasteStyles from the Shift key before raising BeforePaste.
            /// </summary>
            public bool PasteContent { get; set; } = true;
        }

        /// <summary>
        /// Copies and restores the whole text of one text box together with its font, colours and
        /// alignment; the selection inside the box plays no part.
        /// </summary>
        internal sealed class TextElementCopyPasteHandler : ICopyPasteHandler
        {
            public TextElementCopyPasteHandler(TextBox sourceControl)
            {
                _sourceControl = sourceControl ?? throw new ArgumentNullException(nameof(sourceControl));
            }

            /// <summary>
            /// Builds a payload from the box's current Text and appearance; with a null Font the
            /// family is null, the size 9 and the style Regular. The plain text and the JSON go on
            /// one DataObject, so other programs can paste the text while this handler can also
            /// restore the styling.
            /// </summary>
            public void CopyWithStyle()
            {
                var payload = new TextElementCopyPastePayload
                {
                    Text = _sourceControl.Text,
                    FontFamily = _sourceControl.Font?.FontFamily?.Name,
                    FontSize = _sourceControl.Font?.Size ?? 9f,
                    FontStyle = _sourceControl.Font?.Style ?? FontStyle.Regular,
                    ForeColorArgb = _sourceControl.ForeColor.ToArgb(),
                    BackColorArgb = _sourceControl.BackColor.ToArgb(),
                    TextAlign = _sourceControl.TextAlign,
                };

                // Newtonsoft.Json is used for serialization (not legacy Win32
                // clipboard helpers), with a private, versioned format name so
                // PELTENOR styles are never confused with another app's clipboard use.
                var json = JsonConvert.SerializeObject(payload);
                var dataObject = new DataObject();
                // UnicodeText is set with autoConvert true, so it can also be offered in other
                // text formats; the private format is stored without conversion. A null Text is
                // stored as an empty string.
                dataObject.SetData(DataFormats.UnicodeText, true, payload.Text ?? string.Empty);
                dataObject.SetData(ClipboardFormat_QWStyle, false, json);
                // Passing true keeps the data on the clipboard after the application exits.
                Clipboard.SetDataObject(dataObject, true);
            }

            /// <summary>
            /// Order matters: the text and style are captured before Clear empties the box. Clear
            /// removes only the text, and the font and colours stay.
            /// </summary>
            public void CutWithStyle()
            {
                CopyWithStyle();
                _sourceControl.Clear();
            }

            /// <summary>
            /// Prefers the private style format, using the payload only if it deserializes and its
            /// Version equals the format name by ordinal comparison. On success the method returns
            /// without touching plain text, so with pasteContent false only the styling changes.
            /// Missing, empty, unreadable or mismatched data falls through to the UnicodeText
            /// branch, which replaces the whole text and never changes styling.
            /// </summary>
            public void Paste(bool pasteContent, bool pasteStyles)
            {
                var dataObject = Clipboard.GetDataObject();
                if (dataObject == null) return;

                if (dataObject.GetDataPresent(ClipboardFormat_QWStyle))
                {
                    var json = dataObject.GetData(ClipboardFormat_QWStyle) as string;
                    if (!string.IsNullOrEmpty(json))
                    {
                        try
                        {
                            var payload = JsonConvert.DeserializeObject<TextElementCopyPastePayload>(json);
                            if (payload != null && string.Equals(
                                    payload.Version,
                                    ClipboardFormat_QWStyle,
                                    StringComparison.Ordinal))
                            {
                                if (pasteContent)
                                {
                                    _sourceControl.Text = payload.Text ?? string.Empty;
                                }

                                if (pasteStyles)
                                {
                                    try
                                    {
                                        // A null family, or a size of zero or less, falls back to
                                        // the box's current font. The font is created in a using
                                        // declaration and a clone is assigned, because the
                                        // original is disposed when the block ends.
                                        using var font = new Font(
                                            payload.FontFamily ?? _sourceControl.Font.FontFamily.Name,
                                            payload.FontSize > 0 ? payload.FontSize : _sourceControl.Font.Size,
                                            payload.FontStyle);
                                        _sourceControl.Font = (Font)font.Clone();
                                    }
                                    catch
                                    {
                                        // Leave the existing font if the saved one isn't available.
                                    }
                                    // Colours and alignment are set outside the font's try, so
                                    // they are still applied when creating the font fails.
                                    _sourceControl.ForeColor = Color.FromArgb(payload.ForeColorArgb);
                                    _sourceControl.BackColor = Color.FromArgb(payload.BackColorArgb);
                                    _sourceControl.TextAlign = payload.TextAlign;
                                }

                                return;
                            }
                        }
                        catch
                        {
                            // Unreadable data for our format name: fall through to plain text paste.
                        }
                    }
                }

                // Reached only when no usable style payload was found; with pasteContent false
                // nothing is pasted at all.
                if (pasteContent && dataObject.GetDataPresent(DataFormats.UnicodeText))
                {
                    _sourceControl.Text = (string)dataObject.GetData(DataFormats.UnicodeText);
                }
            }

            /// <summary>
            /// Also the default Version of TextElementCopyPastePayload, so a payload written by
            /// CopyWithStyle passes the Version check in Paste.
            /// </summary>
            private const string ClipboardFormat_QWStyle = "PELTENOR.TextElementStyle.v1";

            private readonly TextBox _sourceControl;
        }

        /// <summary>
        /// Versioned JSON payload for a copied PELTENOR text element (text + formatting), put on the
        /// system clipboard and restored by a paste that recognises the same format marker.
        /// </summary>
        public sealed class TextElementCopyPastePayload
        {
            /// <summary>
            /// Defaults to the text-element format name that Paste compares against. The grid
            /// handler reuses this class for each cell, and there the value is not checked.
            /// </summary>
            public string Version { get; set; } = "PELTENOR.TextElementStyle.v1";
            public string Text { get; set; }
            public string FontFamily { get; set; }
            /// <summary>
            /// On paste, a size of zero or less is replaced by the target's current font size in
            /// both handlers.
            /// </summary>
            public float FontSize { get; set; }
            public FontStyle FontStyle { get; set; }
            /// <summary>
            /// Colours are stored as packed ARGB integers from Color.ToArgb and rebuilt with
            /// Color.FromArgb, so named colours come back as plain ARGB values.
            /// </summary>
            public int ForeColorArgb { get; set; }
            public int BackColorArgb { get; set; }
            /// <summary>
            /// The grid handler converts this to and from DataGridViewContentAlignment, keeping
            /// only the horizontal part.
            /// </summary>
            public HorizontalAlignment TextAlign { get; set; }
        }

        /// <summary>
        /// Clipboard handler for a DataGridView's cells. Copy and cut write a rectangle of cells as
        /// tab-separated text plus a per-cell JSON payload. Paste prefers that payload and
        /// otherwise parses tab-separated text; both paste paths place data from the selection or
        /// the current cell using view indices.
        /// </summary>
        internal sealed class GridCopyPasteHandler : ICopyPasteHandler
        {
            public GridCopyPasteHandler(DataGridView gridControl)
            {
                _sourceControl = gridControl ?? throw new ArgumentNullException(nameof(gridControl));
            }

            public void CutWithStyle()
            {
                DoCopyWithStyle(cut: true);
            }

            public void CopyWithStyle()
            {
                DoCopyWithStyle(cut: false);
            }

            /// <summary>
            /// Copies the current cell selection as plain UnicodeText plus a versioned private
            /// payload holding each copied cell's text and styling. When <paramref name="cut"/>
            /// is true the copied cells are cleared.
            /// </summary>
            private void DoCopyWithStyle(bool cut)
            {
                if (_sourceControl == null) return;
                // With no selected cell nothing is copied, and the clipboard keeps its previous
                // contents.
                if (_sourceControl.GetCellCount(DataGridViewElementStates.Selected) == 0) return;

                // The copy covers the bounding rectangle of all selected cells, including
                // unselected cells inside it. Example: selected cells at (row 2, col 1) and (row
                // 4, col 3) give rows 2–4 and columns 1–3, so RowCount 3, ColumnCount 3 and nine
                // copied cells.
                int minRow = int.MaxValue;
                int maxRow = int.MinValue;
                int minCol = int.MaxValue;
                int maxCol = int.MinValue;

                foreach (DataGridViewCell cell in _sourceControl.SelectedCells)
                {
                    if (cell.RowIndex < minRow) minRow = cell.RowIndex;
                    if (cell.RowIndex > maxRow) maxRow = cell.RowIndex;
                    if (cell.ColumnIndex < minCol) minCol = cell.ColumnIndex;
                    if (cell.ColumnIndex > maxCol) maxCol = cell.ColumnIndex;
                }

                // If SelectedCells yielded nothing, the bounds still hold their start values and
                // the counts below would be meaningless, so nothing is copied.
                if (minRow == int.MaxValue) return;

                var payload = new GridCopyPastePayload
                {
                    RowCount = maxRow - minRow + 1,
                    ColumnCount = maxCol - minCol + 1,
                };

                // lines collects one tab-joined line per row; sb holds the current row's fields
                // and is cleared and reused for each row.
                var lines = new List<String>(payload.RowCount);
                var sb = new List<string>(payload.ColumnCount);

                for (int r = minRow; r <= maxRow; r++)
                {
                    sb.Clear();
                    for (int c = minCol; c <= maxCol; c++)
                    {
                        // The indexer takes the column first and then the row.
                        DataGridViewCell cell = _sourceControl[c, r];
                        // Image cells get an empty text field but no entry in Cells and are not
                        // cleared on cut, so a later payload paste leaves the matching target cell
                        // unchanged.
                        if (cell is DataGridViewImageCell)
                        {
                            // Images cannot be carried in the text clipboard/plain format meaningfully.
                            sb.Add(string.Empty);
                            continue;
                        }

                        string text = GetCellText(cell);

                        // Clearing happens after GetCellText has read the cell, so the clipboard
                        // still gets the old value.
                        if (cut)
                        {
                            cell.Value = string.Empty;
                        }

                        // Tabs and line breaks become spaces so that each cell stays one field and
                        // each row one line; the JSON payload below keeps the unmodified text.
                        sb.Add(ToTsvField(text));

                        // Styling payload for every copied cell, resolved with fallback to
                        // defaults.
                        var style = cell.Style;
                        // The cell's own Style counts as empty when it sets none of font, fore
                        // colour, back colour or alignment; then InheritedStyle, which merges
                        // column, row and grid defaults, is used instead. A style that sets only
                        // some of these is kept, and its missing parts fall back to the grid's
                        // DefaultCellStyle below.
                        if (style == null || (style.Font == null && style.ForeColor.IsEmpty && style.BackColor.IsEmpty && style.Alignment == DataGridViewContentAlignment.NotSet))
                        {
                            style = cell.InheritedStyle;
                        }

                        // Font falls back from the chosen style to the grid's default cell style
                        // and then to the WinForms default font, so it is never null here.
                        var font = style?.Font ?? _sourceControl.DefaultCellStyle?.Font ?? System.Windows.Forms.Control.DefaultFont;

                        // Empty colours fall back to the DefaultCellStyle colours, and NotSet
                        // alignment falls back to the default alignment, which
                        // ToHorizontalAlignment reduces to left, centre or right.
                        var cellPayload = new TextElementCopyPastePayload
                        {
                            Text = text,
                            FontFamily = font.FontFamily?.Name,
                            FontSize = font.Size,
                            FontStyle = font.Style,
                            ForeColorArgb = (style?.ForeColor.IsEmpty ?? true) ? _sourceControl.DefaultCellStyle.ForeColor.ToArgb() : style.ForeColor.ToArgb(),
                            BackColorArgb = (style?.BackColor.IsEmpty ?? true) ? _sourceControl.DefaultCellStyle.BackColor.ToArgb() : style.BackColor.ToArgb(),
                            TextAlign = ToHorizontalAlignment((style != null && style.Alignment != DataGridViewContentAlignment.NotSet) ? style.Alignment : _sourceControl.DefaultCellStyle.Alignment),
                        };

                        // Keys are row and column offsets from the rectangle's top-left. Example:
                        // in a copy starting at (2, 1), the cell at row 4, column 3 is stored
                        // under "2,2".
                        string key = $"{r - minRow},{c - minCol}";
                        payload.Cells[key] = cellPayload;
                    }
                    lines.Add(string.Join("\t", sb));
                }

                // Newtonsoft.Json is used for serialization (not legacy Win32
                // clipboard helpers), with a private, versioned format name so
                // PELTENOR grid styles are never confused with another app's clipboard
                // use.
                var json = JsonConvert.SerializeObject(payload);

                // Rows are joined with Environment.NewLine, and no trailing newline is added.
                var plainText = string.Join(Environment.NewLine, lines);
                var dataObject = new DataObject();
                dataObject.SetData(DataFormats.UnicodeText, true, plainText);
                // Both formats share one DataObject; the private JSON format is stored without
                // auto-conversion.
                dataObject.SetData(ClipboardFormat_QW_Grid, false, json);
                Clipboard.SetDataObject(dataObject, true);
            }

            /// <summary>
            /// Tries the grid payload first with an exact Version match, and returns once it has
            /// been applied. Otherwise, only when pasteContent is true, non-empty UnicodeText is
            /// pasted as tab-separated text, so styles can come only from the private payload.
            /// </summary>
            public void Paste(bool pasteContent, bool pasteStyles)
            {
                if (_sourceControl == null) return;
                var dataObject = Clipboard.GetDataObject();
                if (dataObject == null) return;

                if (dataObject.GetDataPresent(ClipboardFormat_QW_Grid))
                {
                    var json = dataObject.GetData(ClipboardFormat_QW_Grid) as string;
                    if (!string.IsNullOrEmpty(json))
                    {
                        try
                        {
                            var payload = JsonConvert.DeserializeObject<GridCopyPastePayload>(json);
                            if (payload != null && string.Equals(
                                    payload.Version,
                                    ClipboardFormat_QW_Grid,
                                    StringComparison.Ordinal))
                            {
                                PastePayload(payload, pasteContent, pasteStyles);
                                return;
                            }
                        }
                        catch
                        {
                            // Unreadable data for our format name: fall through to the
                            // UnicodeText path below rather than writing garbage into cells.
                        }
                    }
                }

                if (pasteContent && dataObject.GetDataPresent(DataFormats.UnicodeText))
                {
                    var textVersion = dataObject.GetData(DataFormats.UnicodeText) as string;
                    if (!string.IsNullOrEmpty(textVersion))
                    {
                        PasteTsv(textVersion);
                    }
                }
            }

            /// <summary>
            /// Applies a PELTENOR grid copy payload at grid view indices. A single-cell selection
            /// receives the payload once, clipped to the grid; a larger rectangular selection
            /// is filled by repeating the payload; without a rectangular selection the payload
            /// is repeated from the current cell to the end of the grid.
            /// </summary>
            private void PastePayload(GridCopyPastePayload payload, bool pasteContent, bool pasteStyles)
            {
                // Counts below 1 would make the modulo mapping below divide by zero, so such
                // payloads are ignored.
                if (payload == null || payload.RowCount < 1 || payload.ColumnCount < 1) return;

                // The destination's top-left is the selection's top-left when
                // GetRectangularSelectionBounds returns a value; otherwise it is the current cell,
                // or (0, 0) when there is none.
                var selection = _sourceControl.GetRectangularSelectionBounds();
                var destinationTopRow = selection?.Top ?? (_sourceControl.CurrentCell?.RowIndex ?? 0);
                var destinationLeftCol = selection?.Left ?? (_sourceControl.CurrentCell?.ColumnIndex ?? 0);

                // Without a rectangular selection these limits stay at the grid's full size, so
                // the payload repeats down and right to the last row and column.
                int maxRows = _sourceControl.RowCount;
                int maxCols = _sourceControl.ColumnCount;

                if (selection != null)
                {
                    if (selection.SingleCellSelection)
                    {
                        // Single cell: the payload is pasted once and clipped to the grid.
                        // Example: a 2×3 payload at row 3, column 2 writes rows 3–4 and columns
                        // 2–4 when the grid has at least 5 rows and 5 columns.
                        maxRows = Math.Min(destinationTopRow + payload.RowCount, maxRows);
                        maxCols = Math.Min(destinationLeftCol + payload.ColumnCount, maxCols);
                    }
                    else
                    {
                        // Larger selection: the selection is filled by repeating the payload;
                        // Bottom and Right are inclusive, hence the +1.
                        maxRows = Math.Min(selection.Bottom + 1, maxRows);
                        maxCols = Math.Min(selection.Right + 1, maxCols);
                    }
                }

                for (int r = destinationTopRow; r < maxRows; r++)
                {
                    for (int c = destinationLeftCol; c < maxCols; c++)
                    {
                        DataGridViewCell cell = _sourceControl[c, r];
                        if (cell == null || cell is DataGridViewImageCell) continue;

                        // The modulo repeats the payload. Example: a 2×2 payload pasted into rows
                        // 5–9 and columns 1–4 maps the cell at row 8, column 4 to ((8−5)%2,
                        // (4−1)%2) = (1,1).
                        int mappedRow = (r - destinationTopRow) % payload.RowCount;
                        int mappedCol = (c - destinationLeftCol) % payload.ColumnCount;

                        string mapKey = $"{mappedRow},{mappedCol}";
                        // Positions with no entry, such as image cells at copy time, leave the
                        // target cell untouched and unselected.
                        if (payload.Cells.TryGetValue(mapKey, out var cellPayload))
                        {
                            if (pasteContent)
                            {
                                cell.Value = cellPayload.Text;
                            }

                            if (pasteStyles)
                            {
                                // Starts from a copy of the cell's effective style, so any
                                // property not set below keeps its current look once this becomes
                                // the cell's own Style.
                                var style = new DataGridViewCellStyle(cell.InheritedStyle);
                                try
                                {
                                    // Font family and size fall back to the cell's current font
                                    // and then to the WinForms default; a failing font creation
                                    // keeps the copied style's font.
                                    string fontFamily = cellPayload.FontFamily ?? style.Font?.FontFamily?.Name ?? System.Windows.Forms.Control.DefaultFont.FontFamily.Name;
                                    float fontSize = cellPayload.FontSize > 0 ? cellPayload.FontSize : (style.Font?.Size ?? System.Windows.Forms.Control.DefaultFont.Size);
                                    using var font = new Font(fontFamily, fontSize, cellPayload.FontStyle);
                                    style.Font = (Font)font.Clone();
                                }
                                catch
                                {
                                    // Leave the existing font if the saved one isn't available.
                                }
                                style.ForeColor = Color.FromArgb(cellPayload.ForeColorArgb);
                                // Selection colours are set to match the normal colours because
                                // pasted cells are selected below; otherwise the selection
                                // highlight would hide the pasted colours.
                                style.SelectionForeColor = style.ForeColor;
                                style.BackColor = Color.FromArgb(cellPayload.BackColorArgb);
                                style.SelectionBackColor = style.BackColor;
                                // Alignment always comes back as a Top variant, because payloads
                                // keep only the horizontal part.
                                style.Alignment = ToDataGridViewContentAlignment(cellPayload.TextAlign);
                                cell.Style = style;
                            }

                            // Each written cell is added to the selection, and cells that were
                            // selected before the paste stay selected.
                            if (!cell.Selected)
                            {
                                cell.Selected = true;
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Applies tab-separated UnicodeText paste <em>content</em> at grid view indices,
            /// with the same destination rules as <see cref="PastePayload"/>.
            /// </summary>
            private void PasteTsv(string tsv)
            {
                // All line endings are reduced to \n before splitting, so CRLF, CR and LF text
                // parse the same way.
                string[] lines = (tsv ?? string.Empty).Replace("\r\n", "\n").Replace("\r", "\n").Split('\n');

                // Trim the single trailing empty line produced by a final newline, so copying
                // ends with a clean grid rather than an extra blank row on first paste.
                if (lines.Length > 0 && lines[lines.Length - 1].Length == 0)
                {
                    Array.Resize(ref lines, lines.Length - 1);
                }
                // Empty text splits into one empty line, which is trimmed above, leaving nothing
                // to paste.
                if (lines.Length == 0) return;

                var selection = _sourceControl.GetRectangularSelectionBounds();
                var destinationTopRow = selection?.Top ?? (_sourceControl.CurrentCell?.RowIndex ?? 0);
                var destinationLeftCol = selection?.Left ?? (_sourceControl.CurrentCell?.ColumnIndex ?? 0);

                // The payload width is the widest row, and shorter rows are padded with empty
                // strings when mapped. Example: "a\tb\r\nc\r\n" gives the rows [a, b] and [c], a
                // 2×2 payload, and the cell under the missing field next to "c" is set to empty.
                var rows = new List<string[]>(lines.Length);
                int payloadColCount = 0;
                foreach (var line in lines)
                {
                    var fields = line.Split('\t');
                    rows.Add(fields);
                    if (fields.Length > payloadColCount) payloadColCount = fields.Length;
                }

                int payloadRowCount = lines.Length;
                if (payloadRowCount == 0 || payloadColCount == 0) return;

                int maxRows = _sourceControl.RowCount;
                int maxCols = _sourceControl.ColumnCount;

                // Same destination rules as PastePayload: clip once for a single cell, fill a
                // larger selection, or repeat to the grid's end.
                if (selection != null)
                {
                    if (selection.SingleCellSelection)
                    {
                        maxRows = Math.Min(destinationTopRow + payloadRowCount, maxRows);
                        maxCols = Math.Min(destinationLeftCol + payloadColCount, maxCols);
                    }
                    else
                    {
                        maxRows = Math.Min(selection.Bottom + 1, maxRows);
                        maxCols = Math.Min(selection.Right + 1, maxCols);
                    }
                }

                for (int r = destinationTopRow; r < maxRows; r++)
                {
                    // The row mapping is computed once per grid row because it does not depend on
                    // the column.
                    int mappedRow = (r - destinationTopRow) % payloadRowCount;
                    var fields = rows[mappedRow];
                    for (int c = destinationLeftCol; c < maxCols; c++)
                    {
                        DataGridViewCell cell = _sourceControl[c, r];
                        if (cell == null || cell is DataGridViewImageCell) continue;

                        int mappedCol = (c - destinationLeftCol) % payloadColCount;
                        string text = mappedCol < fields.Length ? fields[mappedCol] : string.Empty;

                        // Unlike PastePayload, every mapped non-image cell receives a value, empty
                        // or not, and styles are never changed.
                        cell.Value = text ?? string.Empty;
                        if (!cell.Selected)
                        {
                            cell.Selected = true;
                        }
                    }
                }
            }

            /// <summary>
            /// Payloads keep only horizontal placement, so pasted cells always get top vertical
            /// alignment; Left and any other value map to TopLeft.
            /// </summary>
            private static DataGridViewContentAlignment ToDataGridViewContentAlignment(HorizontalAlignment align)
            {
                switch (align)
                {
                    case HorizontalAlignment.Center:
                        return DataGridViewContentAlignment.TopCenter;
                    case HorizontalAlignment.Right:
                        return DataGridViewContentAlignment.TopRight;
                    default:
                        return DataGridViewContentAlignment.TopLeft;
                }
            }

            /// <summary>
            /// Drops the vertical part: for example, MiddleCenter becomes Center and pastes back as
            /// TopCenter. NotSet and left-aligned values give Left.
            /// </summary>
            private static HorizontalAlignment ToHorizontalAlignment(DataGridViewContentAlignment cellAlign)
            {
                switch (cellAlign)
                {
                    case DataGridViewContentAlignment.TopCenter:
                    case DataGridViewContentAlignment.MiddleCenter:
                    case DataGridViewContentAlignment.BottomCenter:
                        return HorizontalAlignment.Center;
                    case DataGridViewContentAlignment.TopRight:
                    case DataGridViewContentAlignment.MiddleRight:
                    case DataGridViewContentAlignment.BottomRight:
                        return HorizontalAlignment.Right;
                    default:
                        return HorizontalAlignment.Left;
                }
            }

            /// <summary>
            /// Prefers FormattedValue, so the copy holds the text the cell displays; it falls back
            /// to Value, and null becomes an empty string.
            /// </summary>
            private static string GetCellText(DataGridViewCell cell)
            {
                if (cell == null || cell is DataGridViewImageCell) return string.Empty;
                return (cell.FormattedValue ?? cell.Value)?.ToString() ?? string.Empty;
            }

            /// <summary>
            /// CRLF is replaced first so that it becomes one space rather than two. Example:
            /// "a\r\nb\tc" becomes "a b c".
            /// </summary>
            private static string ToTsvField(string text)
            {
                return (text ?? string.Empty).Replace("\r\n", " ").Replace("\r", " ").Replace("\n", " ").Replace("\t", " ");
            }

            /// <summary>
            /// Also the default Version of GridCopyPastePayload, so payloads written by
            /// DoCopyWithStyle pass the check in Paste.
            /// </summary>
            private const string ClipboardFormat_QW_Grid = "PELTENOR.GridCells.v1";

            private readonly DataGridView _sourceControl;
        }

        /// <summary>
        /// Versioned JSON payload for a copied PELTENOR grid cell selection (per-cell text + styling
        /// at their view-relative coordinates), put on the system clipboard and restored by a
        /// paste that recognises the same format marker.
        /// </summary>
        public sealed class GridCopyPastePayload
        {
            public string Version { get; set; } = "PELTENOR.GridCells.v1";
            /// <summary>
            /// RowCount and ColumnCount are the copied rectangle's size and serve as modulo
            /// divisors when pasting; a value below 1 makes PastePayload do nothing.
            /// </summary>
            public int RowCount { get; set; }
            public int ColumnCount { get; set; }
            /// <summary>
            /// Keyed "row,column" by offset within the copied rectangle, with no key for image
            /// cells; it starts as an empty dictionary so entries can be added straight away.
            /// </summary>
            public Dictionary<string, TextElementCopyPastePayload> Cells { get; set; } = new Dictionary<string, TextElementCopyPastePayload>();
        }

        /// <summary>
        /// Works from the image path currently in a text box. Each operation builds a fresh
        /// QWDocumentImageHandler from that text and the composer's application file name, so edits
        /// to the box are picked up. Its methods must be called before Dispose, which drops the
        /// text box reference.
        /// </summary>
        public class ImagePropertyHandler : IDisposable
        {
            private bool _disposed;
            private readonly QWLogger _logger = new QWLogger(typeof(ImagePropertyHandler));
            private TextBox _sourceTextBox;
            public const int IMAGE_BORDER_PADDING = 4;

            public ImagePropertyHandler(TextBox imagePathTextBox)
            {
                _sourceTextBox = imagePathTextBox ?? throw new ArgumentNullException(nameof(imagePathTextBox));
            }

            private QWDocumentImageHandler CreateImageHandler()
            {
                return new(_sourceTextBox.Text, ComposerDialog.DocumentProperties.ApplicationFileName);
            }

            /// <summary>
            /// Returns the handler's AbsoluteImagePath for the box's current text.
            /// </summary>
            public string GetAbsoluteImagePath()
            {
                return CreateImageHandler().AbsoluteImagePath;
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            /// <summary>
            /// Only clears the text box reference; the text box itself is left to its owner.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if (!_disposed)
                {
                    if (disposing)
                    {
                        _sourceTextBox = null;
                    }

                    _disposed = true;
                }
            }

            /// <summary>
            /// Returns Ok with an empty value when no image path is set. It returns Fail when the
            /// file is missing, when the handler gives no target path, or when the copy step
            /// returns no name, for instance when the duplicate dialog is cancelled. On success the
            /// value is the imported file name only, not a full path.
            /// </summary>
            public OperationResult EnsureImageImported()
            {
                QWDocumentImageHandler handler = CreateImageHandler();

                if (string.IsNullOrEmpty(handler.AbsoluteImagePath))
                {
                    return OperationResult.Ok("");
                }

                string existingImagePath = handler.AbsoluteImagePath;

                if (string.IsNullOrEmpty(existingImagePath))
                {
                    return OperationResult.Ok("");
                }

                if (!System.IO.File.Exists(existingImagePath))
                {
                    return OperationResult.Fail("File does not exist.");
                }

                if (string.IsNullOrEmpty(handler.ImageTargetPath))
                {
                    return OperationResult.Fail("Application folder does not exist.");
                }

                string importedImagePath = CopyImageToApplicationFolder();

                if (string.IsNullOrEmpty(importedImagePath))
                {
                    return OperationResult.Fail("Image not imported to application folder.");
                }

                return OperationResult.Ok(importedImagePath);
            }

            /// <summary>
            /// Copies the image to the handler's target path and returns the resulting file name.
            /// It returns an empty string when there is nothing to copy or the user cancels the
            /// duplicate dialog. Exceptions from File.Copy are not caught here.
            /// </summary>
            private string CopyImageToApplicationFolder()
            {
                QWDocumentImageHandler handler = CreateImageHandler();

                if (string.IsNullOrEmpty(handler.AbsoluteImagePath) || !System.IO.File.Exists(handler.AbsoluteImagePath))
                {
                    return string.Empty;
                }

                string targetImagePath = handler.ImageTargetPath;

                // When source and target are the same path, ignoring case, the image is already in
                // place and only its name is returned.
                if (targetImagePath.Equals(handler.AbsoluteImagePath, StringComparison.InvariantCultureIgnoreCase))
                {
                    return System.IO.Path.GetFileName(targetImagePath);
                }

                var copyImage = true;

                // A file already at the target path brings up the duplicate dialog, owned by the
                // text box's form.
                if (System.IO.File.Exists(targetImagePath))
                {
                    using var dialog = new CopyDuplicateImageDialog(targetImagePath);

                    if (dialog.ShowDialog(_sourceTextBox.FindForm()) != DialogResult.OK)
                    {
                        return string.Empty;
                    }

                    // Result code 1 keeps the existing file and skips the copy. Code 3 replaces
                    // the file name text in the target path with the name from the dialog. Any
                    // other code after OK leaves copyImage true, so the copy below overwrites the
                    // existing file.
                    switch (dialog.ResultCode)
                    {
                        case 1:
                            copyImage = false;
                            break;
                        case 3:
                            targetImagePath = targetImagePath.Replace(System.IO.Path.GetFileName(targetImagePath), dialog.GetNewFileName());
                            break;
                    }
                }

                if (copyImage)
                {
                    // Overwrite is true, so an existing file at the final target path is replaced.
                    System.IO.File.Copy(handler.AbsoluteImagePath, targetImagePath, true);
                }

                return System.IO.Path.GetFileName(targetImagePath);
            }
        }
    }
}
