using Newtonsoft.Json;
using PELTENOR.Logging;
using System;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;
using System.Collections.Generic;

namespace PELTENOR.DocComposer.UI.Controls.PropertyHandlers
{
	public class TextPropertyHandler : IDisposable
	{
		private bool _disposed;

		private readonly Control _sourceControl;
		private readonly TextBox _targetPropertyTextBox;
		private static readonly QWLogger _logger = new QWLogger(typeof(TextPropertyHandler));

		private readonly ICopyPasteHandler _copyPasteHandler;

		public event EventHandler AfterDelete;
		public event EventHandler AfterKeyPressedHandled;
		public event EventHandler<PasteEventArgs> AfterPaste;
		public event EventHandler<PasteEventArgs> BeforePaste;

		/// <summary>
		/// Reacts to tokens being added (to the targetPropertyTextBox content) by the source control e.g. datagridview or richtextbox
		/// </summary>
		/// <param name="sourceControl">the control to react to e.g. DataGridView or RichTextBox</param>
		/// <param name="targetPropertyTextBox">the textbox to use as the content holder</param>
		public TextPropertyHandler(Control sourceControl, TextBox targetPropertyTextBox)
		{
			_sourceControl = sourceControl ?? throw new ArgumentNullException(nameof(sourceControl));
			_targetPropertyTextBox = targetPropertyTextBox ?? throw new ArgumentNullException(nameof(targetPropertyTextBox));

			// Subscribe to events via the input control's KeyDown event
			_sourceControl.KeyDown += SourceControl_KeyDown;

			// Subscribe to KeyPress and KeyDown events to dynamically update TextBox
			_sourceControl.KeyPress += SourceControl_KeyPress;

			// A DataGridView source gets a grid clipboard handler working on its cells; any other
			// source control gets a text handler working on the target text box.
			_copyPasteHandler = CreateCopyPasteHandler();
		}

		private ICopyPasteHandler CreateCopyPasteHandler()
		{
			switch (_sourceControl)
			{
				case DataGridView grid:
					return new GridCopyPasteHandler(grid);
				default:
					return new TextElementCopyPasteHandler(_targetPropertyTextBox);
			}
		}

		/// <summary>
		/// When dialog is shown, add token to the target property text box that references the Statistic
		/// </summary>
		public void AddStatisticToken()
		{
			try
			{
				using (AddStatisticDialog dialog = new AddStatisticDialog())
				{
					if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK)
						return;

					// Get the selected items
					string abbr = dialog.StatisticAbbreviation;
					string varName = dialog.VariableName;
					string customProperty = dialog.CustomProperty;

					// Create the statistic token
					string token = DocumentTokens.CreateStatisticToken(abbr, varName, customProperty, dialog.FieldFormat);

					// Insert token into the target content box
					InsertText(token);
				}
			}
			catch (Exception ex)
			{
				_logger.LogError(ex, "[{name}], Error adding statistic", nameof(AddStatisticToken));
				MessageBox.Show($"Error adding statistic.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Add Statistic", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// When dialog is shown, add token to the target property text box that references the Prompt
		/// </summary>
		public void AddPromptToken()
		{
			try
			{
				using (AddPromptDialog dialog = new AddPromptDialog())
				{
					if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK)
						return;

					// Get the selected items
					string promptToken = dialog.Prompt;

					// Create the prompt token
					string token = DocumentTokens.CreatePromptToken(promptToken);

					// Insert token into the target content box
					InsertText(token);
				}
			}
			catch (Exception ex)
			{
				_logger.LogError(ex, "[{name}], Error adding prompt", nameof(AddPromptToken));
				MessageBox.Show($"Error adding prompt.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Add Prompt", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// When dialog is shown, add token to the target property text box that references the Variable Value
		/// </summary>
		public void AddVariableValueToken()
		{
			try
			{
				using (AddValueDialog dialog = new AddValueDialog())
				{
					if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK)
						return;

					// Create the variable value token
					string token = DocumentTokens.CreateVariableValueToken(dialog.VariableName, dialog.FieldFormat);

					// Insert token into the target content box
					InsertText(token);
				}
			}
			catch (Exception ex)
			{
				_logger.LogError(ex, "[{name}], Error adding value", nameof(AddVariableValueToken));
				MessageBox.Show($"Error adding value.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Add Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// When dialog is shown, add token to the target property text box that references the System Value
		/// </summary>
		public void AddSystemToken()
		{
			try
			{
				using (AddSystemValueDialog dialog = new AddSystemValueDialog())
				{
					if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK)
						return;

					// Create the system token
					string token = DocumentTokens.CreateSystemToken(dialog.Value, dialog.FieldFormat);

					// Insert token into the target content box
					InsertText(token);
				}
			}
			catch (Exception ex)
			{
				_logger.LogError(ex, "[{name}], Error adding system value", nameof(AddSystemToken));
				MessageBox.Show($"Error adding system value.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Add System Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// When dialog is shown, add token to the target property text box that references a view filter value
		/// </summary>
		public void AddViewFilterValueToken()
		{
			try
			{
				using (AddViewFilterValueDialog dialog = new AddViewFilterValueDialog())
				{
					// The dialog reports whether filters exist before it is shown, so the user
					// gets a message instead of an empty dialog.
					if (!dialog.HasFilters)
					{
						MessageBox.Show("No view filters are available to add.", "Add View Filter Value", MessageBoxButtons.OK, MessageBoxIcon.Information);
						return;
					}

					if (dialog.ShowDialog(_targetPropertyTextBox.TopLevelControl) != DialogResult.OK)
						return;

					// A negative position means no filter was chosen, so nothing is inserted.
					if (dialog.FilterPosition < 0)
						return;

					string token = DocumentTokens.CreateViewFilterToken(dialog.FilterPosition);

					InsertText(token);
				}
			}
			catch (Exception ex)
			{
				_logger.LogError(ex, "[{name}], Error adding view filter value", nameof(AddViewFilterValueToken));
				MessageBox.Show($"Error adding view filter value.{Environment.NewLine}{Environment.NewLine}{ex.Message}", "Add View Filter Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void InsertText(string text)
		{
			if (_targetPropertyTextBox.IsDisposed)
			{
				_logger.LogDebug("[{name}], Target control is disposed", nameof(InsertText));
				return;
			}

			// Insert the token at the current cursor position.
			int currentPos = _targetPropertyTextBox.SelectionStart;
			// Setting Text replaces the whole content and resets the caret, so the position is
			// saved first. Example: "ab" with caret at 1 and token "{x}" gives "a{x}b" with "{x}"
			// selected.
			_targetPropertyTextBox.Text = _targetPropertyTextBox.Text.Insert(currentPos, text);
			_targetPropertyTextBox.SelectionStart = currentPos;
			_targetPropertyTextBox.SelectionLength = text.Length;

			// Set focus to allow immediate editing.
			_targetPropertyTextBox.Focus();
		}

		private void SourceControl_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (_targetPropertyTextBox.IsDisposed)
			{
				_logger.LogDebug("[{name}], Target control is disposed", nameof(SourceControl_KeyPress));
				return;
			}

			// Ignore control characters or keys used to navigate cells
			if (char.IsControl(e.KeyChar))
				return;

			// Append the typed character to the target TextBox.
			_targetPropertyTextBox.Text += e.KeyChar;

			// Suppress the key press so that the DataGridView doesn’t process it.
			e.Handled = true;
			AfterKeyPressedHandled?.Invoke(this, EventArgs.Empty);
		}

		private void SourceControl_KeyDown(object sender, KeyEventArgs e)
		{
			if (_targetPropertyTextBox.IsDisposed)
			{
				_logger.LogDebug("[{name}], Target control is disposed", nameof(SourceControl_KeyDown));
				return;
			}

			// Skip if the event is already handled
			if (e.Handled)
			{
				// Lets other handlers registered on the source control claim keys first.
				_logger.LogDebug("[{name}], KeyDown already handled, skipping. {keyCode}", nameof(SourceControl_KeyDown), e.KeyCode.ToString());
				return;
			}

			// Append a new line to the target TextBox
			if (e.KeyCode == Keys.Enter)
			{
				// A hidden target lets Enter through to the source control, e.g. for grid cell
				// navigation.
				if (_targetPropertyTextBox.Visible)
				{
					e.SuppressKeyPress = true;
					e.Handled = true;
					_targetPropertyTextBox.Text += Environment.NewLine;
				}
				return;
			}

			// Delete the associated text
			if (e.KeyCode == Keys.Delete)
			{
				// Delete is always consumed, even when the target is hidden, and AfterDelete is
				// always raised so listeners can clear their own state.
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

		private void HandleControlKey(KeyEventArgs e)
		{
			// A hidden target leaves Ctrl shortcuts to the source control's own behaviour.
			if (!_targetPropertyTextBox.Visible)
				return;

			if (!e.Control)
				return;

			switch (e.KeyCode)
			{
				case Keys.V:
					e.SuppressKeyPress = true;
					e.Handled = true;

					// Paste, copy and cut all act on the whole text box, not on a partial
					// selection.
					_targetPropertyTextBox.SelectAll();

					// Allow caller to react to paste options
					var beforePasteArgs = new PasteEventArgs
					{
						PasteStyles = !e.Shift,
						PasteContent = true
					};

					BeforePaste?.Invoke(this, beforePasteArgs);

					try
					{
						if (!beforePasteArgs.Cancel)
						{
							_copyPasteHandler.Paste(
								beforePasteArgs.PasteContent,
								beforePasteArgs.PasteStyles
							);
						}
					}
					finally
					{
						// AfterPaste is raised in finally, so it fires even when the paste is
						// cancelled or throws.
						AfterPaste?.Invoke(this, beforePasteArgs);
					}
					break;

				case Keys.C:
					e.SuppressKeyPress = true;
					e.Handled = true;
					_targetPropertyTextBox.SelectAll();
					_copyPasteHandler.CopyWithStyle();
					break;

				case Keys.X:
					e.SuppressKeyPress = true;
					e.Handled = true;
					_targetPropertyTextBox.SelectAll();
					_copyPasteHandler.CutWithStyle();
					break;

				case Keys.Z:
					// The key press is not suppressed here, unlike the other shortcuts.
					e.Handled = true;
					if (_targetPropertyTextBox.CanUndo)
					{
						_targetPropertyTextBox.Undo();
					}
					break;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (_disposed)
				return;

			if (disposing) 
			{
				// Unsubscribe from event handlers
				_sourceControl.KeyDown -= SourceControl_KeyDown;
				_sourceControl.KeyPress -= SourceControl_KeyPress;
			}
			_disposed = true;
		}
	}

	public sealed class PasteEventArgs : EventArgs
	{
		public bool Cancel { get; set; }

		public bool PasteStyles { get; set; }

		public bool PasteContent { get; set; } = true;
	}

	/// <summary>
	/// Version identifier we put in the custom clipboard format
	/// so that we can learn to read older formats if needed.
	/// </summary>
	public sealed class TextElementCopyPastePayload
	{
		public string Version { get; set; } = "PELTENOR.TextElementStyle.v1";

		public string Text { get; set; }

		public string FontFamily { get; set; }
		public float FontSize { get; set; }
		public FontStyle FontStyle { get; set; }

		public int ForeColorArgb { get; set; }
		public int BackColorArgb { get; set; }
		public HorizontalAlignment TextAlign { get; set; }
	}

	/// <summary>
	/// WinForms TextBox:
	///   Your control is: System.Windows.Forms.TextBox.
	///   It exposes Text, Font, ForeColor, BackColor, TextAlign, etc. directly.
	/// 	So the handler must treat TextBox as a single “cell”:
	/// 	Copy → serialize {Text, Font, ForeColor, BackColor, TextAlign} plus your own custom format.
	/// 	Paste → clear Text and apply that style / text back into the TextBox.
	/// </summary>
	internal sealed class TextElementCopyPasteHandler : ICopyPasteHandler
	{
		private static readonly QWLogger _logger = new QWLogger(typeof(TextElementCopyPasteHandler));

		const string ClipboardFormat_QWStyle = "PELTENOR.TextElementStyle.v1";

		private readonly TextBox _sourceControl;

		public TextElementCopyPasteHandler(TextBox sourceControl)
		{
			_sourceControl = sourceControl ?? throw new ArgumentNullException(nameof(sourceControl));
		}

		/// <summary>
		/// Copy and keep original: we just Copy; no special “cut” semantics.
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
				TextAlign = _sourceControl.TextAlign
			};

			string json = JsonConvert.SerializeObject(payload);

			var data = new DataObject();

			// Plain text for other applications.
			data.SetData(DataFormats.UnicodeText, true, payload.Text ?? string.Empty);

			// Your own custom format so you can reconstruct your cell/style model.
			data.SetData(ClipboardFormat_QWStyle, false, json);
			Clipboard.SetDataObject(data, true);
		}

		/// <summary>
		/// For the TextBox, “cut” copies the text and style, then clears the text.
		/// </summary>
		public void CutWithStyle()
		{
			// One cell -> same as copy.
			CopyWithStyle();
			_sourceControl.Clear();
		}

		/// <summary>
		/// For the TextBox, “paste” means overwrite Text and apply paste style properties.
		/// </summary>
		public void Paste(bool pasteContent, bool pasteStyles)
		{
			var dataObject = Clipboard.GetDataObject();
			if (dataObject == null)
				return;

			if (dataObject.GetDataPresent(ClipboardFormat_QWStyle))
			{
				var json = dataObject.GetData(ClipboardFormat_QWStyle) as string;
				if (!string.IsNullOrEmpty(json))
				{
					try
					{
						var payload = JsonConvert.DeserializeObject<TextElementCopyPastePayload>(json);
						// An exact ordinal version match is required. Anything else falls back to
						// plain text below.
						if (payload != null && string.Equals(payload.Version, ClipboardFormat_QWStyle, StringComparison.Ordinal))
						{
							if (pasteContent)
							{
								_sourceControl.Text = payload.Text ?? string.Empty;
							}

							if (pasteStyles)
							{
								try
								{
									using (Font target = new Font(payload.FontFamily ?? _sourceControl.Font.FontFamily.Name
									, payload.FontSize > 0 ? payload.FontSize : _sourceControl.Font.Size, payload.FontStyle))
									{
										// The clone outlives the using block that disposes target.
										// If the font cannot be built, the colours and alignment
										// below are still applied.
										_sourceControl.Font = (Font)target.Clone();
									}
								}
								catch (Exception ex)
								{
									_logger.LogError(ex, "[{name}], Error applying font styles, font most likely missing on machine.", nameof(Paste));
								}

								_sourceControl.ForeColor = Color.FromArgb(payload.ForeColorArgb);
								_sourceControl.BackColor = Color.FromArgb(payload.BackColorArgb);
								_sourceControl.TextAlign = payload.TextAlign;
							}

							// Returning stops the plain text fallback from overwriting the text
							// just pasted.
							return;
						}
					}
					catch (Exception ex)
					{
						_logger.LogError(ex, "[{name}], Error deserializing clipboard payload", nameof(Paste));
						// any issues in try.. fallback to generic text below
					}
				}
			}

			// Generic text fallback
			if (pasteContent && dataObject.GetDataPresent(DataFormats.UnicodeText))
			{
				// Plain text replaces the whole text box and its style stays unchanged.
				_sourceControl.Text = (string)dataObject.GetData(DataFormats.UnicodeText);
				return;
			}
		}
	}

	/// <summary>
	/// Version identifier we put in the custom clipboard format
	/// so that we can learn to read older formats if needed.
	/// </summary>
	public sealed class GridCopyPastePayload
	{
		public string Version { get; set; } = "PELTENOR.GridCells.v1";
		public Dictionary<string, TextElementCopyPastePayload> Cells { get; set; } = new Dictionary<string, TextElementCopyPastePayload>();
		public int RowCount { get; set; }
		public int ColumnCount { get; set; }
	}

	/// <summary>
	/// WinForms DataGridView:
	///   Your control is a System.Windows.Forms.DataGridView.
	///   It does not have a Text property; content is in cells: CurrentCell, CurrentCellAddress, SelectedCells.
	/// </summary>
	internal sealed class GridCopyPasteHandler : ICopyPasteHandler
	{
		private static readonly QWLogger _logger = new QWLogger(typeof(GridCopyPasteHandler));

		const string ClipboardFormat_QW_Grid = "PELTENOR.GridCells.v1";

		private readonly DataGridView _sourceControl;

		public GridCopyPasteHandler(DataGridView gridControl)
		{
			_sourceControl = gridControl ?? throw new ArgumentNullException(nameof(gridControl));
		}

		public void CutWithStyle()
		{
			DoCopyWithStyle(true);
		}

		public void CopyWithStyle()
		{
			DoCopyWithStyle(false);
		}

		/// <summary>
		/// Copies the current cells in the DataGridView, along with style.
		/// </summary>
		private void DoCopyWithStyle(bool cut)
		{
			if (_sourceControl == null)
				return;

			// No cells selected? Do nothing (or you could copy just the current cell if you want)
			if (_sourceControl.GetCellCount(DataGridViewElementStates.Selected) == 0)
				return;

			// 1) Compute the bounding rectangle of the *selected region*.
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

			// Reached only if SelectedCells yields nothing even though the selected-count check
			// passed.
			if (minRow == int.MaxValue)
				return; // nothing selected

			var payload = new GridCopyPastePayload
			{
				RowCount = maxRow - minRow + 1,
				ColumnCount = maxCol - minCol + 1
			};

			// Build TSV/“Excel grid” text for copying from a grid range selection.
			// Each row separated by "\n", each column by a single tab "\t".
			// Leave cells empty instead of removing them so that it does not skew the indices.

			// 2) Build text + payload for *every cell in the bounding rectangle*.
			var textRows = new List<string>(payload.RowCount);
			var textRow = new List<string>(payload.ColumnCount);

			// Every cell in the bounding rectangle is copied, including unselected cells inside
			// it. With cut they are cleared too. This keeps relative indices stable for
			// non-rectangular selections.
			for (int r = minRow; r <= maxRow; r++)
			{
				textRow.Clear();

				for (int c = minCol; c <= maxCol; c++)
				{
					var cell = _sourceControl[c, r];

					//
					// ---- TEXT for TSV ----
					//
					// For hidden cells, CellFormatting doesn't run, so FormattedValue == Value.
					string cellText = GetCellText(cell);

					// Image cells add an empty TSV field to keep columns aligned. They get no
					// payload entry and are never cleared by cut.
					if (cell is DataGridViewImageCell)
					{
						textRow.Add(string.Empty);
					}
					else
					{
						textRow.Add(ToTsvField(cellText));

						// If cut is needed then clear the cell
						if (cut)
						{
							// The cell is cleared only after its text has been read above, so the
							// clipboard holds the value from before the cut.
							cell.Value = string.Empty;
						}

						//
						// ---- STYLE for PELTENOR payload ----
						//
						// Look at cell.Style first, then fall back to inherited.
						var cellStyle = cell.Style;

						// A cell Style with nothing set means the look comes from the column, row
						// or grid, so InheritedStyle is used to capture what is shown.
						if (cellStyle == null ||
							(cellStyle.Font == null && cellStyle.ForeColor.IsEmpty &&
							 cellStyle.BackColor.IsEmpty && cellStyle.Alignment == DataGridViewContentAlignment.NotSet))
						{
							cellStyle = cell.InheritedStyle;
						}

						// Font falls back from the cell style to the grid default and then the
						// control default, so the payload always records some font.
						var font = cellStyle?.Font ?? _sourceControl.DefaultCellStyle?.Font ?? Control.DefaultFont;

						var cellPayload = new TextElementCopyPastePayload
						{
							Text = cellText,
							FontFamily = font.FontFamily?.Name,
							FontSize = font.Size,
							FontStyle = font.Style,
							ForeColorArgb = (cellStyle?.ForeColor.IsEmpty ?? true)
											? _sourceControl.DefaultCellStyle.ForeColor.ToArgb()
											: cellStyle.ForeColor.ToArgb(),
							BackColorArgb = (cellStyle?.BackColor.IsEmpty ?? true)
											? _sourceControl.DefaultCellStyle.BackColor.ToArgb()
											: cellStyle.BackColor.ToArgb(),
							TextAlign = ToHorizontalAlignment(cellStyle != null && cellStyle.Alignment == DataGridViewContentAlignment.NotSet
												? _sourceControl.DefaultCellStyle.Alignment
												: cellStyle.Alignment)
						};

						// Relative address *inside* the copied rectangle
						string key = $"{r - minRow},{c - minCol}";
						payload.Cells[key] = cellPayload;
					}
				}

				// Columns are tab-joined. Rows are joined with Environment.NewLine, which PasteTsv
				// normalises back to '\n'.
				textRows.Add(string.Join("\t", textRow));
			}

			string json = JsonConvert.SerializeObject(payload);
			string tsv = string.Join(Environment.NewLine, textRows);
			var data = new DataObject();
			data.SetData(DataFormats.UnicodeText, true, tsv);
			data.SetData(ClipboardFormat_QW_Grid, false, json);
			// copy: true keeps the data on the clipboard after the application exits.
			Clipboard.SetDataObject(data, copy: true);
		}

		public void Paste(bool pasteContent, bool pasteStyles)
		{
			if (_sourceControl == null)
				return;

			var dataObject = Clipboard.GetDataObject();
			if (dataObject == null)
				return;

			// ---- 1) Primary path: PELTENOR payload ----
			if (dataObject.GetDataPresent(ClipboardFormat_QW_Grid))
			{
				var json = dataObject.GetData(ClipboardFormat_QW_Grid) as string;
				if (!string.IsNullOrEmpty(json))
				{
					try
					{
						var payload = JsonConvert.DeserializeObject<GridCopyPastePayload>(json);
						// Only an exact ordinal version match is read. Any other version falls
						// through to the plain text path.
						if (payload != null && string.Equals(payload.Version, ClipboardFormat_QW_Grid, StringComparison.Ordinal))
						{
							PastePayload(payload, pasteContent, pasteStyles);
							// Returning here keeps the plain text fallback from overwriting what
							// the payload just pasted.
							return;
						}
					}
					catch (Exception ex)
					{
						_logger.LogError(ex, "[{name}], Error deserializing clipboard payload. Fallback to TSV text.", nameof(Paste));
						// any issues in try.. fallback to generic text below
					}
				}
			}

			// ---- 2) Fallback: generic Unicode text (TSV from Excel to DataGridView) ----
			if (pasteContent && dataObject.GetDataPresent(DataFormats.UnicodeText))
			{
				var tsv = dataObject.GetData(DataFormats.UnicodeText) as string;

				if (!string.IsNullOrEmpty(tsv))
				{
					PasteTsv(tsv);
				}
			}
		}

		private void PastePayload(GridCopyPastePayload payload, bool pasteContent, bool pasteStyles)
		{
			if (payload == null || payload.RowCount < 1 || payload.ColumnCount < 1)
				return;

			// Ensure bounds selection if some cells are selected
			GridSelectionBounds bounds = DataGridViewExtensions.GetRectangularSelectionBounds(_sourceControl);
			// The top-left cell where we begin painting
			int startRow = bounds?.Top ?? _sourceControl.CurrentCell?.RowIndex ?? 0;
			int startCol = bounds?.Left ?? _sourceControl.CurrentCell?.ColumnIndex ?? 0;

			// Don’t try to write beyond the grid
			int maxRow = _sourceControl.RowCount;
			int maxCol = _sourceControl.ColumnCount;

			// If bounds found selected cells, then clamp known bounds values
			if (bounds != null)
			{
				// With a single cell selected, the paste covers exactly the payload size from that
				// cell. Example: start row 3, payload 2 rows, grid with 4 rows gives min(5,4)=4,
				// so only row 3 is written.
				if (bounds.SingleCellSelection)
				{
					maxRow = Math.Min(startRow + payload.RowCount, maxRow);
					maxCol = Math.Min(startCol + payload.ColumnCount, maxCol);
				}
				else
				{
					// With a wider selection, the selection decides the extent and the payload
					// repeats to fill it. Bottom and Right are inclusive, hence +1.
					maxRow = Math.Min(bounds.Bottom + 1, maxRow);
					maxCol = Math.Min(bounds.Right + 1, maxCol);
				}
			}

			for (int row = startRow; row < maxRow; row++)
			{
				for (int col = startCol; col < maxCol; col++)
				{
					var cell = _sourceControl[col, row];
					if (cell == null)
						continue;
					if (cell is DataGridViewImageCell)
						continue;

					// Map to the local pattern in the copied payload.
					// The bounding rectangle starts at (0,0) in payload coordinates.
					int localRow = (row - startRow) % payload.RowCount;
					int localCol = (col - startCol) % payload.ColumnCount;
					string key = $"{localRow},{localCol}";

					// Keys missing from the payload (image cells at copy time) leave the target
					// cell unchanged.
					if (!payload.Cells.TryGetValue(key, out var cellPayload))
						continue; // no style for this location

					//
					// ---- VALUE ----
					//
					if (pasteContent)
					{
						cell.Value = cellPayload.Text;
					}

					//
					// ---- STYLE ----
					//
					if (pasteStyles)
					{
						// The new style starts as a copy of what the cell currently shows, so only
						// font, colours and alignment change.
						var newStyle = new DataGridViewCellStyle(cell.InheritedStyle);

						try
						{
							using (Font target = new Font(
							cellPayload.FontFamily ?? newStyle.Font?.FontFamily?.Name ?? Control.DefaultFont.FontFamily.Name,
							cellPayload.FontSize > 0 ? cellPayload.FontSize : (newStyle.Font?.Size ?? Control.DefaultFont.Size),
							cellPayload.FontStyle))
							{
								// The clone is needed because target is disposed at the end of the
								// using block. If the font cannot be built, the old font stays and
								// colours and alignment are still applied.
								newStyle.Font = (Font)target.Clone();
							}
						}
						catch (Exception ex)
						{
							_logger.LogError(ex, "[{name}], Error applying font styles, font most likely missing on machine.", nameof(PastePayload));
						}

						newStyle.ForeColor = Color.FromArgb(cellPayload.ForeColorArgb);
						// Selection colours match the pasted ones because pasted cells are
						// selected just below and would otherwise show the selection colour
						// instead.
						newStyle.SelectionForeColor = newStyle.ForeColor;

						newStyle.BackColor = Color.FromArgb(cellPayload.BackColorArgb);
						newStyle.SelectionBackColor = newStyle.BackColor;

						newStyle.Alignment = ToDataGridViewContentAlignment(cellPayload.TextAlign);

						// Font is Regular, Bold and so on, the same as the copied font; vertical
						// alignment is always Top.
						cell.Style = newStyle;
					}

					// Mark cell as selected after paste
					if (!cell.Selected)
						cell.Selected = true;
				}
			}
		}

		/// <summary>
		/// Paste simple external text (Excel, Notepad, etc.) using TSV semantics:
		///   - '\n' rows
		///   - '\t' columns
		/// </summary>
		private void PasteTsv(string tsv)
		{
			// Normalise to '\n' as row separator
			string[] rowsArr = (tsv ?? string.Empty).Replace("\r\n", "\n").Replace('\r', '\n').Split('\n');

			// Remove a final empty row if the text ended with a newline.
			if (rowsArr.Length > 0 && rowsArr[rowsArr.Length - 1].Length == 0)
			{
				// Text ending in a newline, e.g. "a\tb\n", splits into ["a\tb", ""]. Dropping the
				// last empty element leaves one row.
				Array.Resize(ref rowsArr, rowsArr.Length - 1);
			}

			if (rowsArr.Length == 0)
				return;

			// Compute the maximum numbers of columns in the tsv “grid” before painting.
			var tsvRows = new List<string[]>(rowsArr.Length);
			int maxTsvColCount = 0;
			foreach (var row in rowsArr)
			{
				var cols = row.Split('\t');
				tsvRows.Add(cols);
				if (cols.Length > maxTsvColCount)
					maxTsvColCount = cols.Length;
			}

			// Selection (single cell or rectangle)
			GridSelectionBounds bounds = DataGridViewExtensions.GetRectangularSelectionBounds(_sourceControl);

			// Start from selection’s TopLeft (or current cell if nothing selected).
			int startRow = bounds?.Top ?? _sourceControl.CurrentCell?.RowIndex ?? 0;
			int startCol = bounds?.Left ?? _sourceControl.CurrentCell?.ColumnIndex ?? 0;

			int totalRowCount = tsvRows.Count;
			if (totalRowCount == 0 || maxTsvColCount == 0)
				return;

			// Don’t paint outside the grid
			int maxTargetRow = _sourceControl.RowCount;
			int maxTargetCol = _sourceControl.ColumnCount;

			// If bounds found selected cells, then clamp known bounds values
			if (bounds != null)
			{
				// Same clamping rule as PastePayload: one cell takes the text's size, a larger
				// selection is filled by repeating the text.
				if (bounds.SingleCellSelection)
				{
					maxTargetRow = Math.Min(startRow + totalRowCount, maxTargetRow);
					maxTargetCol = Math.Min(startCol + maxTsvColCount, maxTargetCol);
				}
				else
				{
					maxTargetRow = Math.Min(bounds.Bottom + 1, maxTargetRow);
					maxTargetCol = Math.Min(bounds.Right + 1, maxTargetCol);
				}
			}

			for (int targetRow = startRow; targetRow < maxTargetRow; targetRow++)
			{
				// The paste source repeats in both directions. A 2-row source painted over 5
				// target rows uses source rows 0,1,0,1,0.
				int tsvRowIndex = (targetRow - startRow) % totalRowCount;
				var tsvRow = tsvRows[tsvRowIndex];

				for (int targetCol = startCol; targetCol < maxTargetCol; targetCol++)
				{
					var cell = _sourceControl[targetCol, targetRow];
					if (cell == null)
						continue;
					if (cell is DataGridViewImageCell)
						continue;

					// Columns repeat over maxTsvColCount, the widest source row. Shorter rows come
					// out empty past their end instead of wrapping early.
					int tsvColIndex = (targetCol - startCol) % maxTsvColCount;
					// Ragged rows are padded: with rows "a\tb" and "c", target column 1 of the
					// second row gets an empty string.
					string cellText = tsvColIndex < tsvRow.Length ? tsvRow[tsvColIndex] : string.Empty;

					cell.Value = cellText ?? string.Empty;

					if (!cell.Selected)
						cell.Selected = true;
				}
			}
		}

		private static DataGridViewContentAlignment ToDataGridViewContentAlignment(HorizontalAlignment align)
		{
			switch (align)
			{
				case HorizontalAlignment.Center:
					// Only the horizontal part comes through the payload, so pasted cells always
					// align to the top.
					return DataGridViewContentAlignment.TopCenter;
				case HorizontalAlignment.Right:
					return DataGridViewContentAlignment.TopRight;
				case HorizontalAlignment.Left:
				default:
					return DataGridViewContentAlignment.TopLeft;
			}
		}

		private static HorizontalAlignment ToHorizontalAlignment(DataGridViewContentAlignment cellAlign)
		{
			switch (cellAlign)
			{
				// Every vertical variant maps to its horizontal part, and NotSet maps to Left.
				case DataGridViewContentAlignment.MiddleCenter:
				case DataGridViewContentAlignment.TopCenter:
				case DataGridViewContentAlignment.BottomCenter:
					return HorizontalAlignment.Center;

				case DataGridViewContentAlignment.MiddleRight:
				case DataGridViewContentAlignment.TopRight:
				case DataGridViewContentAlignment.BottomRight:
					return HorizontalAlignment.Right;

				default:
					return HorizontalAlignment.Left;
			}
		}

		private static string GetCellText(DataGridViewCell cell)
		{
			if (cell == null || cell is DataGridViewImageCell)
				return string.Empty;

			// FormattedValue is what users see; fall back to Value if needed.
			object raw = cell.FormattedValue ?? cell.Value;
			return raw?.ToString() ?? string.Empty;
		}

		/// <summary>
		/// Keep TSV semantics: sanitise newlines and tabs so text can
		/// safely live inside a single cell.
		/// </summary>
		private static string ToTsvField(string text)
		{
			// Embedded line breaks and tabs become spaces so they do not split rows or columns.
			return text?
				   .Replace("\r\n", " ")
				   .Replace("\r", " ")
				   .Replace("\n", " ")
				   .Replace("\t", " ")
				   ?? string.Empty;
		}
	}
}
